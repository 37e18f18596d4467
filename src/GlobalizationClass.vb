Imports System.Globalization
Imports System.Reflection
Imports System.Resources
Imports System.Windows.Forms

Friend Class GlobalizationClass

    ''' <summary>
    ''' Shared resource manager, created on the first lookup and reused by every later call.
    ''' </summary>
    Private Shared rm As ResourceManager

    Private Shared Sub InitializeManager()
        ' Only the first call builds the manager; later calls find it already set and return at
        ' once.
        If (rm Is Nothing) Then
            Dim asm As Assembly = Assembly.GetExecutingAssembly
            rm = New ResourceManager("ixtatec.ixtatec", asm)
        End If
    End Sub

    Public Shared Function AddCulturesToTree() As List(Of String) 'Получаем список культур поддерживаемых в системе
        Dim LangList = New List(Of String)
        ' The list is fixed to these two cultures and gives their English display names rather
        ' than culture codes.
        LangList.AddRange(New String() {CultureInfo.GetCultureInfo("en-us").EnglishName,
                                        CultureInfo.GetCultureInfo("ru-ru").EnglishName})
        Return LangList
    End Function

    Public Shared Function GetResourceValue(ByVal resourceName As String) As String 'Основная функция, вытаскивающая определенные поля из .restx файлов
        InitializeManager()
        ' Looks the key up for the application's current culture, falling back to the neutral
        ' resources; a key found nowhere yields Nothing, which callers treat as leaving the text
        ' unchanged.
        Return rm.GetString(resourceName, Application.CurrentCulture)
    End Function

    Public Shared Function GetCurrentCultureName() As String 'Получение имени текущей культуры
        Return CultureInfo.CurrentCulture.EnglishName
    End Function

    Private Shared Function GetResourceNameForControl(ByVal control As Control) As String 'Получение значения тега с текстом для element'a
        If control Is Nothing Then
            Return String.Empty
        Else
            ' Key convention: a control named BtnExit is looked up as BtnExitText.
            Return String.Format("{0}Text", control.Name)
        End If
    End Function

    Private Shared Function GetResourceNameForControlsToolTip(ByVal control As Control) As String 'Получение значения тега с текстом для tooltip
        If control Is Nothing Then
            Return String.Empty
        Else
            ' The tooltip key for the same control would be BtnExitToolTip.
            Return String.Format("{0}ToolTip", control.Name)
        End If
    End Function

    Public Shared Sub LocalizeForm(ByVal parent As Control) 'Текущая интернационализация
        Try
            ' Only a type whose direct base is Form gets a caption, and every such form takes the
            ' same frmHeaderText title.
            If parent.GetType().BaseType.FullName = "System.Windows.Forms.Form" Then
                Dim resTitle As String = String.Empty
                'если форма
                resTitle = GetResourceValue("frmHeaderText") 'Set caption
                If Not String.IsNullOrEmpty(resTitle) Then
                    parent.Text = resTitle
                End If
            End If
            If Not (parent Is Nothing) Then
                If parent.Controls.Count > 0 Then
                    For Each c As Control In parent.Controls
                        Dim resName As String = String.Empty
                        Dim tTip As String = String.Empty
                        ' Both keys are fetched for every child; a missing or empty entry keeps
                        ' the design-time text or tooltip.
                        resName = GetResourceValue(GetResourceNameForControl(c)) 'Set caption for other objects
                        tTip = GetResourceValue(GetResourceNameForControlsToolTip(c)) 'Set toolTip for other objects
                        If Not String.IsNullOrEmpty(resName) Then
                            c.Text = resName
                        End If
                        If Not String.IsNullOrEmpty(tTip) Then
                            ' A new ToolTip component is created for each control that has tooltip
                            ' text.
                            Dim toolTip As New ToolTip
                            toolTip.SetToolTip(c, tTip)
                        End If
                        If c.Controls.Count > 0 Then 'recursion
                            ' Containers are localized recursively, so nested panels and their
                            ' children are covered as well.
                            LocalizeForm(c)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure stops localization of the remaining controls and is reported both on the
            ' console and in a message box.
            Console.WriteLine(ex.Message)
            MessageBox.Show(ex.Message)
        End Try
    End Sub 'LocalizeForm

End Class
