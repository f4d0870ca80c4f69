' Helpers for the configurator form that look up, create and fill sections and zones on a card in
' SQL Server, and that arm or disarm a section. CheckSection reads a section id from a
' table-valued function. AddSectioonToCard and AddZoneToSection call stored procedures and read
' back the new ID. Each helper opens its own connection from ConString, logs exceptions through
' LogMessage and returns a failure value instead of throwing. SectionAction sends the command
' through Action, stores the resulting state with SaveSectionConrolState and reports the outcome
' in message boxes.
#Disable Warning CA1416 ' Проверка совместимости платформы

Imports System.Linq.Expressions
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator

    ''' <summary>
    ''' Returns SECTIONID from the first row whose SNUM matches. It returns 0 when no row matches or
    ''' the column is NULL, and -1 when the connection or query fails, so callers can tell "not
    ''' found" from "error".
    ''' </summary>
    Private Async Function CheckSection(CardId As Integer, SectionNum As Integer) As Task(Of Integer)
        Dim SectionId = 0
        Try
            Using Connection = New SqlConnection(ConString)
                Await Connection.OpenAsync()
                ' The function narrows the rows by card inside SQL, and the WHERE clause then
                ' narrows them by section number.
                Using Command = New SqlCommand("SELECT [CARDID],[SNUM],[ZNUM],[ZONEID],[SECTIONID] FROM [dbo].[fn_check_zone_section] (@CARDID) WHERE [SNUM]=@SNUM", Connection)
                    Command.Parameters.Add("@CARDID", SqlDbType.Int).Value = CardId
                    Command.Parameters.Add("@SNUM", SqlDbType.Int).Value = SectionNum
                    Using Reader = Await Command.ExecuteReaderAsync()
                        If Reader.HasRows Then
                            If Await Reader.ReadAsync() Then
                                ' NULL becomes 0. The Object value is converted implicitly to
                                ' Integer, so a non-numeric value would throw, land in the Catch
                                ' and give -1.
                                SectionId = If(IsDBNull(Reader("SECTIONID")), 0, Reader("SECTIONID"))
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"[dbo].[fn_check_zone_section]: {ex.Message}")
            Return -1
        End Try
        Return SectionId
    End Function

    ''' <summary>
    ''' Gives True only when the procedure returns a row with an ID greater than 0. No rows, a NULL
    ''' or non-positive ID, or any exception all give False.
    ''' </summary>
    Private Async Function AddZoneToSection(CardId As Integer, SectionId As Integer, ZoneNum As Integer, ZoneType As Integer) As Task(Of Boolean)
        Try
            Using Connection = New SqlConnection(ConString)
                Await Connection.OpenAsync()
                Using Command = New SqlCommand("EXECUTE [dbo].[sp_ADD_ZONE] @CARD, @SECTION ,@NUM ,@TYPE ,@KIND ,@DEF,@FLAG ,@DELAYIN ,@DELAYOUT ", Connection)
                    With Command.Parameters
                        .Add("@CARD", SqlDbType.Int).Value = CardId
                        .Add("@SECTION", SqlDbType.Int).Value = SectionId
                        .Add("@NUM", SqlDbType.Int).Value = ZoneNum
                        .Add("@TYPE", SqlDbType.Int).Value = ZoneType
                        ' Kind, flag and both delays are fixed. The description is built from the
                        ' zone number, so zone 5 gets "Зона №5".
                        .Add("@KIND", SqlDbType.Int).Value = 1
                        .Add("@DEF", SqlDbType.Char).Value = $"Зона №{ZoneNum}"
                        .Add("@FLAG", SqlDbType.Int).Value = 0
                        .Add("@DELAYIN", SqlDbType.Int).Value = 0
                        .Add("@DELAYOUT", SqlDbType.Int).Value = 0
                    End With
                    Using Reader = Await Command.ExecuteReaderAsync()
                        If Reader.HasRows Then
                            While Await Reader.ReadAsync()
                                Dim ZoneId As Integer = If(IsDBNull(Reader("ID")), 0, Reader("ID"))
                                ' Returns on the first row, so any later rows are never read.
                                Return If(ZoneId > 0, True, False)
                            End While
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"EXECUTE [dbo].[sp_ADD_ZONE]: {ex.Message}")
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the ID from the first row that sp_ADD_SECTION produces, or 0 when no row or a NULL
    ''' ID comes back.
    ''' </summary>
    Private Async Function AddSectioonToCard(CardId As Integer, SectionNum As Integer) As Task(Of Integer)
        Dim SectionId As Integer = 0
        Try
            Using Connection = New SqlConnection(ConString)
                Await Connection.OpenAsync()
                ' The sixth procedure argument is a literal NULL in the SQL text, not a bound
                ' parameter.
                Using Command = New SqlCommand("EXECUTE [dbo].[sp_ADD_SECTION]  @CARD ,@NUM ,@NAME ,@PWD ,@STATE ,NULL ,@DEF ,@FLAG ", Connection)
                    With Command.Parameters
                        .Add("@CARD", SqlDbType.Int).Value = CardId
                        .Add("@NUM", SqlDbType.Int).Value = SectionNum
                        .Add("@NAME", SqlDbType.Char).Value = $"Раздел №{SectionNum}"
                        .Add("@PWD", SqlDbType.Char).Value = ""
                        .Add("@STATE", SqlDbType.Int).Value = 0
                        .Add("@DEF", SqlDbType.Char).Value = "Создан ZenlaRia"
                        .Add("@FLAG", SqlDbType.Int).Value = 1

                    End With
                    Using Reader = Await Command.ExecuteReaderAsync()
                        If Reader.HasRows Then
                            If Await Reader.ReadAsync() Then
                                ' As in CheckSection, the Object value is converted implicitly to
                                ' Integer.
                                SectionId = If(IsDBNull(Reader("ID")), 0, Reader("ID"))
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"EXECUTE [dbo].[sp_ADD_SECTION]: {ex.Message}")
            ' A failure before any row is read leaves SectionId at 0, so this returns -1, the same
            ' error value that CheckSection uses.
            Return SectionId - 1
        End Try
        Return SectionId
    End Function

    ''' <summary>
    ''' SState is the section's state before the command, and success stores the opposite. A "Yes"
    ''' to the open-zones prompt calls this again with AllowArmWithError set to True. Other DONE
    ''' values (a timeout, a rejected command or an error) change nothing and show the error text.
    ''' </summary>
    Async Private Sub SectionAction(SState As Integer, SectionNum As Integer, AllowArmWithError As Boolean)
        ' Read at call time, so the command targets whatever PCN id frmMain holds at that moment.
        Dim PCNid As Integer = frmMain.GLOBAL_PCNID
        ShowSplashScreen("Выполнение команды")
        ' The splash screen stays up for the whole awaited call. DONE, EVT and DEF on the result
        ' drive every branch below.
        Dim result = Await Action(MODULNUM, PCNid, SectionNum, SState, AllowArmWithError)

        CloseSplashScreen()
        Await Task.Delay(100)

        Select Case result.DONE
            Case 1
                ' Any SState other than Disarmed (0) counts as armed, so success then stores
                ' Disarmed.
                If SState = ZenlaRia.SectionState.Disarmed Then
                    SaveSectionConrolState(SectionNum, ZenlaRia.SectionState.Armed)
                    MessageBox.Show($"Раздел №{SectionNum} поставлен на охрану.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    SaveSectionConrolState(SectionNum, ZenlaRia.SectionState.Disarmed)
                    MessageBox.Show($"Раздел №{SectionNum} снят с охраны.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Case 2
                Select Case result.EVT
                    ' R772 and E772 both store Armed without showing a message, even though DONE
                    ' is 2 and not 1.
                    Case "R772"
                        SaveSectionConrolState(SectionNum, ZenlaRia.SectionState.Armed)
                    Case "E772"
                        SaveSectionConrolState(SectionNum, ZenlaRia.SectionState.Armed)
                    Case "R773"
                        ' Answering No leaves the stored state unchanged and shows nothing more.
                        If MessageBox.Show($"{result.DEF}. Поставить с нарушенными зонами?", "Внимание!", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = vbYes Then
                            SectionAction(SState, SectionNum, True)
                        End If
                    Case Else
                        MessageBox.Show(result.DEF, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            Case Else
                MessageBox.Show(result.DEF, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub
End Class

''' <summary>
''' Integer values compared with SState in SectionAction: 0 for disarmed and 1 for armed.
''' </summary>
Public Enum SectionState
    Disarmed = 0
    Armed = 1
End Enum
