' Saves edits made on the object card form to SQL Server. It updates a card's name and address,
' redefines a zone or a section through stored procedures, and deletes a responsible-person
' record. Each method opens its own connection from ConString and runs one parameterized command.
' It then reports the outcome as a Boolean instead of throwing. Any exception is logged through
' LoggerModule and becomes False, so callers must check the result. The methods share no state
' besides the connection string.
Imports System.Data.Common
Imports System.Text.Json.Serialization
Imports MaterialSkin
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports OpenCvSharp

Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

#Region "METHODS"
    ''' <summary>
    ''' Changes only the NAME and ADDRESS columns of the row whose ID matches. The affected-row
    ''' count is not checked, so an ID with no row still returns True.
    ''' </summary>
    Private Async Function EditCard(ID As Integer, NAME As String, ADDRESS As String) As Task(Of Boolean)
        Try
            Using con = New SqlConnection(ConString)
                Await con.OpenAsync()
                Using Com0 = New SqlCommand("UPDATE [dbo].[tbl_CARD] SET [NAME] = @NAME, [ADDRESS] = @ADDRESS WHERE ID =@ID", con)
                    Com0.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    Com0.Parameters.Add("@NAME", SqlDbType.Char).Value = NAME
                    Com0.Parameters.Add("@ADDRESS", SqlDbType.Char).Value = ADDRESS
                    Await Com0.ExecuteNonQueryAsync()
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"UPDATE [dbo].[tbl_CARD] : {ex.Message}")
            Return False
        End Try
        ' Reached only when opening the connection and executing the update raised no exception.
        Return True
    End Function

    Private Async Function EditZoneDef(zoneId As Integer, SectionId As Integer, ZoneNum As Integer, def As String) As Task(Of Boolean)
        Try
            Using con = New SqlConnection(ConString)
                Await con.OpenAsync()
                ' The caller supplies only the zone id, section id, number and definition. Type
                ' and kind are always sent as 1, and flag and both delays as 0.
                Using Com1 = New SqlCommand("EXECUTE [dbo].[sp_EDIT_ZONE] @ZONEID ,@SECTIONID ,@NUM ,@TYPE  ,@KIND ,@DEF  ,@FLAG ,@DELAYIN ,@DELAYOUT", con)
                    With Com1.Parameters
                        .Add("@ZONEID", SqlDbType.Int).Value = zoneId
                        .Add("@SECTIONID", SqlDbType.Int).Value = SectionId
                        .Add("@NUM", SqlDbType.Int).Value = ZoneNum
                        .Add("@TYPE", SqlDbType.Int).Value = 1
                        .Add("@KIND", SqlDbType.Int).Value = 1
                        .Add("@DEF", SqlDbType.Char).Value = def
                        .Add("@FLAG", SqlDbType.Int).Value = 0
                        .Add("@DELAYIN", SqlDbType.Int).Value = 0
                        .Add("@DELAYOUT", SqlDbType.Int).Value = 0
                    End With
                    Await Com1.ExecuteReaderAsync
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"EXECUTE [dbo].[sp_EDIT_ZONE]: {ex.Message}")
            Return False
        End Try
        Return True
    End Function

    Private Async Function EditSectionDef(SectionID As Integer, SectionNum As Integer, SectionName As String) As Task(Of Boolean)
        Try
            Using con = New SqlConnection(ConString)
                Await con.OpenAsync()
                ' Only the section id, number and name come from the caller. Password, definition
                ' and flag are fixed literals here.
                Using Com1 = New SqlCommand("EXECUTE [dbo].[sp_EDIT_SECTION] @SECTIONID ,@NUM ,@NAME ,@PWD ,@DEF ,@FLAG", con)
                    With Com1.Parameters
                        .Add("@SECTIONID", SqlDbType.Int).Value = SectionID
                        .Add("@NUM", SqlDbType.Int).Value = SectionNum
                        .Add("@NAME", SqlDbType.Char).Value = SectionName
                        .Add("@PWD", SqlDbType.Char).Value = ""
                        .Add("@STATE", SqlDbType.Int).Value = 0
                        .Add("@DEF", SqlDbType.Char).Value = "Создат ZenlaRia"
                        .Add("@FLAG", SqlDbType.Int).Value = 1
                    End With
                    Await Com1.ExecuteReaderAsync
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"EXECUTE [dbo].[sp_EDIT_SECTION]: {ex.Message}")
            Return False
        End Try
        Return True
    End Function

    Private Async Function Del_Resp(id As Integer) As Task(Of Boolean)
        Try
            Using con = New SqlConnection(ConString)
                Await con.OpenAsync()
                Using Com = New SqlCommand("EXECUTE [dbo].[sp_DELETE_CARD_RESP] @CFIOID", con)
                    Com.Parameters.Add("@CFIOID", SqlDbType.Int).Value = id
                    Await Com.ExecuteNonQueryAsync
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"EXECUTE [dbo].[sp_DELETE_CARD_RESP]: {ex.Message}")
            ' Unlike the other methods, this one also shows the error text to the user before
            ' returning False.
            MessageBox.Show($"Ошибка: {ex.Message}")
            Return False
        End Try
        Return True
    End Function
#End Region

End Class
