' Deletes sections and zones through stored procedures and looks up zone ids through the
' fn_check_zone_section table function. Each method opens its own connection from ConString, so
' the calls share no state and need no set order. Every exception is logged through LogMessage and
' turned into a sentinel return value. The deletes return True or False. The lookups return the
' id, 0 when nothing matches, or -1 on error.
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports System.Net.Http
Imports Microsoft.Data.SqlClient
Imports System.Net.Mail
Imports Newtonsoft.Json.Linq
Imports OpenCvSharp
Imports OpenCvSharp.Extensions

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes a section with sp_DELETE_SECTION. Any exception, whether from opening the connection
    ''' or from the procedure, is logged and becomes False, so callers learn of a failure only
    ''' through the return value. SectionID is typed Object but bound to an Int parameter, so it
    ''' must convert to an integer when the command runs.
    ''' </summary>
    Private Async Function DeletSectionInCard(SectionID As Object) As Task(Of Boolean)
        Try
            Using con As New SqlConnection(ConString)
                Dim cmd As SqlCommand
                Await con.OpenAsync
                cmd = New SqlCommand("EXECUTE [dbo].[sp_DELETE_SECTION] @SECTIONID", con)
                Try
                    cmd.Parameters.Add("@SECTIONID", SqlDbType.Int).Value = SectionID
                    Await cmd.ExecuteNonQueryAsync
                Finally
                    ' cmd is assigned before this inner Try, so it is set whenever the Finally
                    ' runs. The Using block then closes the connection after the command is
                    ' disposed.
                    If cmd IsNot Nothing Then
                        cmd.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            LogMessage(String.Format("EXECUTE [dbo].[sp_DELETE_SECTION]: {0}", ex.Message))
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Passes only the zone id to sp_DELETE_ZONE, with no section named. DeletZoneInSection is the
    ''' call that ties a deletion to one section. It keeps the same True/False contract as
    ''' DeletSectionInCard.
    ''' </summary>
    Private Async Function DeletZoneFromAllSection(ZoneID As Integer) As Task(Of Boolean)
        Try
            Using con As New SqlConnection(ConString)
                Dim cmd As SqlCommand
                Await con.OpenAsync
                cmd = New SqlCommand("EXECUTE [dbo].[sp_DELETE_ZONE]  @ZONEID", con)
                Try
                    cmd.Parameters.Add("@ZONEID", SqlDbType.Int).Value = ZoneID
                    Await cmd.ExecuteNonQueryAsync
                Finally
                    If cmd IsNot Nothing Then
                        cmd.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            LogMessage(String.Format("EXECUTE [dbo].[sp_DELETE_ZONE]: {0}", ex.Message))
            Return False
        End Try
        Return True
    End Function
    Private Async Function DeletZoneInSection(SectionID As Integer, ZoneID As Integer) As Task(Of Boolean)
        Try
            Using con As New SqlConnection(ConString)
                Dim cmd As SqlCommand
                Await con.OpenAsync
                ' The parameters are bound by name, so the order of the Add calls below need not
                ' match their order in the EXECUTE text.
                cmd = New SqlCommand("EXECUTE [dbo].[sp_DELETE_ZONE_SECTION]  @ZONEID,@SECTIONID", con)
                Try
                    cmd.Parameters.Add("@ZONEID", SqlDbType.Int).Value = ZoneID
                    cmd.Parameters.Add("@SECTIONID", SqlDbType.Int).Value = SectionID
                    Await cmd.ExecuteNonQueryAsync
                Finally
                    If cmd IsNot Nothing Then
                        cmd.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            LogMessage(String.Format("EXECUTE [dbo].[sp_DELETE_ZONE]: {0}", ex.Message))
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Finds a zone id by card and zone number across every section the function returns for that
    ''' card. If several sections hold the same zone number, only the first row read is used. It
    ''' returns 0 when nothing matches and -1 on error, so callers must check for both before using
    ''' the result.
    ''' </summary>
    Private Async Function GetZoneId(CardId As Integer, ZoneNumr As Integer) As Task(Of Integer)
        Dim ZoneID As Integer = 0
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync
                Using command As New SqlCommand("SELECT [CARDID],[SNUM],[ZNUM],[ZONEID] FROM [dbo].[fn_check_zone_section] (@CARDID) WHERE [ZNUM] = @ZNUM", conn)
                    command.Parameters.Add("@CARDID", SqlDbType.Int).Value = CardId
                    command.Parameters.Add("@ZNUM", SqlDbType.Int).Value = ZoneNumr
                    Dim reader As SqlDataReader = Await command.ExecuteReaderAsync
                    If reader.HasRows Then
                        If Await reader.ReadAsync Then
                            ' A matching row whose ZONEID is NULL gives 0, the same result as no
                            ' matching row at all.
                            ZoneID = If((IsDBNull(reader("ZONEID"))), 0, CType(reader("ZONEID"), Integer))
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            LogMessage(String.Format("[dbo].[fn_check_zone_section]: {0}", ex.Message))
            Return -1
        End Try
        Return ZoneID
    End Function
    ''' <summary>
    ''' Runs the same lookup as GetZoneId but also filters on section number, so the result comes
    ''' from a single section. The 0 and -1 results mean the same as in GetZoneId.
    ''' </summary>
    Private Async Function GetZoneIdInSection(CardId As Integer, ZoneNumr As Integer, SectionNum As Integer) As Task(Of Integer)
        Dim ZoneID As Integer = 0
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync
                Using command As New SqlCommand("SELECT [CARDID],[SNUM],[ZNUM],[ZONEID] FROM [dbo].[fn_check_zone_section] (@CARDID) WHERE [SNUM]=@SNUM AND [ZNUM]=@ZNUM", conn)
                    command.Parameters.Add("@CARDID", SqlDbType.Int).Value = CardId
                    command.Parameters.Add("@SNUM", SqlDbType.Int).Value = SectionNum
                    command.Parameters.Add("@ZNUM", SqlDbType.Int).Value = ZoneNumr
                    Dim reader As SqlDataReader = Await command.ExecuteReaderAsync
                    If reader.HasRows Then
                        If Await reader.ReadAsync Then
                            ZoneID = If((IsDBNull(reader("ZONEID"))), 0, CType(reader("ZONEID"), Integer))
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            LogMessage(String.Format("[dbo].[fn_check_zone_section]: {0}", ex.Message))
            Return -1
        End Try
        Return ZoneID
    End Function

End Class
