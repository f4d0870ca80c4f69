Imports System.Reflection
Imports Microsoft.Data.Sql
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits Form

    ' Установка соединения с БД

    Public Property MODULNUM As Integer
        Get
            Return _MODULNUM
        End Get
        Set(value As Integer)
            _MODULNUM = value
        End Set
    End Property

    Private Function IsParadox(value As Integer) As Boolean

        If ModulGroup = 1 Then
            IsParadox = True
        Else
            IsParadox = False

        End If
    End Function

    ''' <summary>
    ''' Groups 2, 3 and 4 count as proxy, and group 1 counts as Paradox. Any other group is neither.
    ''' </summary>
    Private Function IsProxy(value As Integer) As Boolean
        IsProxy = False

        Select Case ModulGroup
            Case 2, 3, 4
                IsProxy = True
        End Select

    End Function

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)

        ' DoubleBuffered is not public on DataGridView, so it is set through reflection. The
        ' handle now exists, and double buffering cuts flicker when many grid rows repaint.
        Dim sw = GetType(DataGridView).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        sw.SetValue(Me.DataGridView_Zone, True, Nothing)
        sw.SetValue(Me.DataGridView_Users, True, Nothing)

    End Sub

    ' Показать сплэш-скрин (немодально, в потоке формы)
    Private Sub ShowSplashScreen(message As String)
        ShowSplashScreenInternal(message)
    End Sub

    ' Функция, которая показывает сплэш-скрин
    Private Sub ShowSplashScreenInternal(message As String)
        splash = New frmSplashScreen()
        splash.SetCaption(message) ' Используем переданное сообщение
        splash.StartPosition = FormStartPosition.CenterScreen
        splash.Show(Me) ' Показываем форму
    End Sub

    ' Потокобезопасный метод для закрытия сплэш-скрина
    Public Sub CloseSplashScreen()
        If splash IsNot Nothing Then
            Try
                ' Проверяем, нужно ли использовать Invoke для вызова закрытия формы в основном потоке
                If splash.InvokeRequired Then
                    splash.Invoke(Sub() SafeCloseSplash())
                Else
                    SafeCloseSplash()
                End If
            Catch ex As Exception
                ' Логируем ошибку, возникшую при попытке закрытия формы
                LogMessage($"Ошибка при закрытии сплэш-скрина: {ex.Message}")
            Finally
                ' The reference is cleared even when closing failed, so a later call never retries
                ' this instance; the next splash is always a new form.
                splash = Nothing ' Освобождаем ссылку на форму
            End Try
        End If
    End Sub

    ' Выделенный метод для безопасного закрытия splash-экрана
    Private Sub SafeCloseSplash()
        ' A form that is already disposed, or whose handle does not exist yet, is left alone, so a
        ' second close is a no-op.
        If splash IsNot Nothing AndAlso Not splash.IsDisposed AndAlso splash.IsHandleCreated Then
            splash.Close() ' Закрываем форму, если она существует и её дескриптор создан
        End If
    End Sub

    ''' <summary>
    ''' The parameter hides the splash field, so the caption goes only to the instance passed in.
    ''' Nothing is ignored.
    ''' </summary>
    Public Sub UpdateSplashCaption(splash As frmSplashScreen, caption As String)
        If splash IsNot Nothing Then
            If splash.InvokeRequired Then
                splash.Invoke(Sub() splash.SetCaption(caption))
            Else
                splash.SetCaption(caption)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load adds rows into the existing dt_ZONESTATE rather than replacing it. The table must
    ''' already exist, and the caller clears it if only the new result is wanted.
    ''' </summary>
    Protected Sub LoadData_DECODE_ZONESTATE(MODULID As Integer, ID As Integer, ATZ As Integer)
        ' Используем строку ConString, чтобы установить соединение
        Using con As New SqlConnection(ConString)
            con.Open() ' Открываем соединение

            ' Создаем SQL-команду для выполнения запроса
            Using sqlcom As New SqlCommand("EXECUTE [dbo].[sp_DECODE_ZONESTATE] @MODUL,@ID,@ATZ", con)

                ' Задаем параметры для хранимой процедуры
                sqlcom.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                ' Values are sent as typed Int parameters bound by name, never spliced into the
                ' SQL text.
                sqlcom.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                sqlcom.Parameters.Add("@ATZ", SqlDbType.Int).Value = ATZ

                ' Выполняем команду и загружаем результаты в DataTable
                Dim DR_ZONESTATE As SqlDataReader = sqlcom.ExecuteReader

                ' Заполняем таблицу данными
                dt_ZONESTATE.Load(DR_ZONESTATE)
            End Using

        End Using
    End Sub

    Protected Sub AntLivel(Livel As Integer)
        ' The level is stored before Invalidate, because Invalidate only queues the repaint and
        ' painting happens later.
        signalLevel = Livel
        Panel_Signal_Livel.Invalidate() ' Перерисовываем панель
        ' ToolTip создаётся один раз на форму и освобождается вместе с ней
        Static toolTip As New ToolTip(components)

        ' Настраиваем время отображения примечания
        toolTip.AutoPopDelay = 5000    ' Время, в течение которого виден ToolTip (в миллисекундах)
        toolTip.InitialDelay = 1000    ' Время, через которое появляется ToolTip (в миллисекундах)
        toolTip.ReshowDelay = 500      ' Время до повторного появления ToolTip (в миллисекундах)
        toolTip.ShowAlways = True      ' Показывать ToolTip даже если форма неактивна

        ' Устанавливаем примечание для контрола
        toolTip.SetToolTip(Panel_Signal_Livel, "Уровень сигнала передатчика!")
    End Sub

End Class
