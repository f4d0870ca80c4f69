' Writes the configurator's section and zone layout into the database card of the current module.
' SaveConfigToBase first resolves the card through GetCardIdByModulID, then takes one of two paths
' by module type. For Paradox panels it only aligns sections 1 to 8 with SectionState. Otherwise
' it walks the zone grid row by row, syncing the card's sections with the card-wide flags and each
' zone's section membership with that row's flags. The lookup helpers return 0 for an absent
' record, so each step checks before it adds or deletes.
Imports Microsoft.Data.SqlClient
Imports ZenlaRia.CameraConfigurator

Partial Public Class frmConfigurator
    Inherits Form

    ''' <summary>
    ''' Returns False when the module has no card or its lookup fails, and at the first failed
    ''' section add, section delete or zone removal. A missing section for a zone, or a failed zone
    ''' delete within a section, is only logged, and the save goes on.
    ''' </summary>
    Private Async Function SaveConfigToBase() As Task(Of Boolean)

        ' A value of 0 means the module has no card row and -1 means the lookup threw; both stop
        ' the save on the next line.
        Dim Card As Integer = Await GetCardIdByModulID(MODULID)
        If Card <= 0 Then Return False

        Dim CardResult = GetSectionsAllResult()

        ' This is worked out once, before any grid row is handled. It is also True when the flag
        ' list is empty, which sends the card through the final section sweep.
        Dim IsEmptyCard As Boolean = CardResult.All(Function(x) x = 0)

        'Если панель опрашивается проверяем разделы
        If IsParadox(ModulType) Then

            Dim bufPanelSection As Integer

            'Проверка наличия + обновление/добавление
            For i As Integer = 1 To 8
                ' CheckSection gives the existing section's ID, or 0 if it is absent, and that
                ' decides whether to add or delete.
                bufPanelSection = Await CheckSection(Card, i)

                ' Positions up to SectionState.Count must exist and the rest are removed. With a
                ' count of 3, sections 1 to 3 are added if missing, and any of 4 to 8 found in the
                ' card are deleted.
                If i < SectionState.Count + 1 Then

                    If bufPanelSection = 0 Then

                        bufPanelSection = Await AddSectioonToCard(Card, i)

                        If bufPanelSection <= 0 Then
                            LoggerModule.LogMessage($"Ошибка добавления раздела №{i} в карточку объекта ID: {Card}")
                            Return False
                        End If

                    End If

                Else

                    'Здесь удаление 
                    If bufPanelSection > 0 Then
                        'При обнаружении в панели лишних секций удаляем
                        If Not Await DeletSectionInCard(bufPanelSection) Then
                            LoggerModule.LogMessage($"ошибка удаления раздела в объекте id: {Card}")
                            Return False
                        End If
                    End If

                End If

            Next

            Return True  'Только для Парадокса на этом и заканчиваем

        Else    'Для адрес ZONE

            Dim ZoneSection As Integer

            For Each Row As DataGridViewRow In DataGridView_Zone.Rows

                If Not Row.IsNewRow Then

                    ' Zone numbers follow grid order, so row 0 is zone 1, and reordering rows
                    ' changes which database zone a row maps to.
                    Dim ZoneNumber As Integer = Row.Index + 1

                    'Определяем добавлена зона, или необходимо её удалить

                    Dim ZoneAdd As Object = Row.Cells("ZONETYPE").Value

                    Dim ZoneBuf As Integer = Await GetZoneId(Card, ZoneNumber)

                    ' A blank, non-numeric or non-positive type counts as no zone and sends the
                    ' row to the removal branch.
                    If ZoneAdd IsNot Nothing AndAlso IsNumeric(ZoneAdd) AndAlso CType(ZoneAdd, Integer) > 0 Then   'Добавляем зону

                        'Проверяем разделы карточки
                        Dim AddSectionCounter As Integer = 1
                        ' The n-th flag maps to section n. This card-wide pass repeats for every
                        ' row that has a zone, so the needed sections exist before the membership
                        ' pass below looks them up.
                        For Each SectionFlag As Integer In CardResult

                            Dim SectionID As Integer = Await CheckSection(Card, AddSectionCounter)

                            If SectionFlag = 1 Then

                                If SectionID = 0 Then

                                    Dim NewSectionID As Integer = Await AddSectioonToCard(Card, AddSectionCounter)

                                    If NewSectionID <= 0 Then
                                        LoggerModule.LogMessage($"Ошибка добавления раздела №{AddSectionCounter} в карточку объекта ID: {Card}")
                                        Return False
                                    End If

                                    SectionID = NewSectionID
                                End If
                            Else
                                If SectionID > 0 Then
                                    If Not Await DeletSectionInCard(SectionID) Then
                                        LoggerModule.LogMessage($"Ошибка удаления раздела в объекте ID: {Card}")
                                        Return False
                                    End If
                                End If
                            End If

                            AddSectionCounter += 1
                        Next

                        ' The per-row flags use the same position-to-section mapping: a 1 at
                        ' position 2 means the zone belongs to section 2.
                        Dim SaveSectionResult As List(Of Integer) = GetSectionsResultForRow(Row.Index)

                        AddSectionCounter = 1
                        For Each Buf As Integer In SaveSectionResult

                            ZoneSection = Await CheckSection(Card, AddSectionCounter)

                            ' A non-zero result means the zone is already in that section, so it
                            ' is not added a second time.
                            Dim SaveSection As Integer = Await GetZoneIdInSection(Card, ZoneNumber, AddSectionCounter)   'Проверяем добавлена ли зона

                            If Buf = 1 Then

                                If ZoneSection > 0 Then

                                    If SaveSection = 0 Then    'Если не добавлена

                                        If Not Await AddZoneToSection(Card, ZoneSection, ZoneNumber, ZoneAdd) Then
                                            LoggerModule.LogMessage($"Ошибка добавления зоны:{ZoneNumber} объекта ID: {Card}")
                                            Return False
                                        End If
                                    End If
                                Else
                                    LoggerModule.LogMessage($"Ошибка Добавления зоны №{ZoneNumber} в раздел , раздел не найден:{AddSectionCounter} объекта ID: {Card}")
                                End If
                            Else
                                If SaveSection > 0 Then
                                    ' This uses the zone ID from the card-level lookup, not
                                    ' SaveSection. A failure here is only logged, and the loop
                                    ' goes on.
                                    If Not Await DeletZoneInSection(ZoneSection, ZoneBuf) Then
                                        LoggerModule.LogMessage($"Ошибка удаления зоны ID:{ZoneSection} объекта ID: {Card}")
                                    End If
                                End If
                            End If

                            AddSectionCounter += 1
                        Next

                    Else

                        'Удаляем зону из всех разделов
                        If ZoneBuf > 0 Then
                            ' This runs only when the card already holds the zone, because an
                            ' absent zone needs no removal.
                            If Not Await DeletZoneFromAllSection(ZoneBuf) Then
                                LoggerModule.LogMessage($"Ошибка удаления зоны:{ZoneNumber} объекта ID: {Card}")
                                Return False
                            End If
                        End If
                    End If

                End If

            Next

            ' When every card flag was 0, sections 1 to SectionCount are deleted once all rows
            ' have been processed.
            If IsEmptyCard Then

                For cCard As Integer = 1 To SectionCount
                    Dim SectionBuf = Await CheckSection(Card, cCard)

                    If SectionBuf > 0 Then
                        If Not Await DeletSectionInCard(SectionBuf) Then
                            LoggerModule.LogMessage($"Ошибка удаления раздела в объекте ID: {Card}")
                            Return False
                        End If
                    End If
                Next

            End If

            Return True
        End If

    End Function
    ''' <summary>
    ''' Gives the module's card ID, 0 when there is no card or its ID is null, or -1 when any
    ''' database error occurs, with the message logged.
    ''' </summary>
    Private Async Function GetCardIdByModulID(modulid As Object) As Task(Of Integer)

        Dim cardid As Integer

        Try
            Using con As New SqlConnection(ConString)
                Await con.OpenAsync()

                ' Only the first returned row is read. Without an ORDER BY, the server decides
                ' which card comes first if several share a module.
                Using sqlCmd As New SqlCommand("SELECT [ID] FROM [dbo].[tbl_CARD] WHERE [MODUL]=@MODUL", con)

                    sqlCmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = modulid
                    Dim reader = Await sqlCmd.ExecuteReaderAsync()
                    If reader.HasRows Then
                        If Await reader.ReadAsync() Then
                            cardid = If(IsDBNull(reader("ID")), 0, CInt(reader("ID")))
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"SELECT [ID] FROM [dbo].[tbl_CARD]: {ex.Message}")
            ' Returning -1 separates a failed query from a module with no card (0), though
            ' SaveConfigToBase rejects both alike.
            Return -1
        End Try

        Return cardid

    End Function
End Class
