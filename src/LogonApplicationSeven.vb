''' <summary>
''' Lets the user preview an image and install it as the Windows logon background, or switch back to
''' the default one. On load, the command line is parsed to set the image path and the message
''' language. The image is then loaded as the form background, and the form and buttons are sized
''' from the primary screen. The apply and restore buttons write the image file and the
''' OEMBackground registry value, then lock the workstation so the result shows and end the program.
''' Every message and caption is chosen by languageapp, which can only be "en" or "sp".
''' </summary>
Public Class LogonApplicationSeven
    Public languageapp As String = "en"
    ''' <summary>
    ''' Default image next to the executable; a /f argument on the command line replaces it.
    ''' </summary>
    Public logonPath As String = Application.StartupPath & "\backgroundDefault.jpg"
    Private Sub LogonApplicationSeven_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '//Form Settings:
        Dim y As Integer
        Dim fullcommand() As String
        Dim collectingPath As Boolean = False
        ' Command() is split on single spaces, so a path with spaces arrives as several pieces;
        ' collectingPath True means later pieces still belong to the /f path.
        fullcommand = Split(Microsoft.VisualBasic.Command(), " ")
        ' VB allows changing the loop counter inside a For loop, so the /f case advances y to
        ' consume the filename piece. For example, "/f C:\My Pics\a.jpg" splits into "/f", "C:\My"
        ' and "Pics\a.jpg". The /f case takes "C:\My", and Case Else then appends " Pics\a.jpg".
        For y = LBound(fullcommand) To UBound(fullcommand)
            ' Only the switch match is lower-cased; path pieces keep their original case because
            ' fullcommand(y) itself is stored.
            Select Case LCase(fullcommand(y))
                Case "/d"
                    'Continue
                Case "/f"
                    ' A trailing /f with nothing after it keeps the default logonPath.
                    If y = UBound(fullcommand) Then
                        MsgBox("Filename not specified.")
                        collectingPath = False
                        Exit Select
                    Else
                        collectingPath = True
                        y = y + 1
                    End If
                    ' Because y was already advanced, a piece starting with "/" here is rejected
                    ' as a filename and is not read as a switch.
                    If Strings.Left(fullcommand(y), 1) = "/" Then
                        MsgBox("Invalid filename.")
                        collectingPath = False
                    Else
                        logonPath = fullcommand(y)
                    End If
                Case "/en"
                    languageapp = "en"
                Case "/sp"
                    languageapp = "sp"
                Case Else
                    If collectingPath = True Then
                        If Strings.Left(fullcommand(y), 1) = "/" Then
                            collectingPath = False
                        Else
                            logonPath = logonPath & " " & fullcommand(y)
                        End If
                    End If
            End Select
        Next

        'Cargar imagen del logon para esta aplicación
        Try
            ' Parsing runs first, so a /sp switch anywhere on the line already chooses the
            ' language of this error message. A missing or unreadable image ends the program
            ' through End, before any layout happens.
            Me.BackgroundImage = Image.FromFile(logonPath)
        Catch
            Select Case languageapp
                Case "sp"
                    MsgBox("Error al buscar el archivo para aplicar, asegurese que backgroundDefault.jpg se encuentre junto a este programa", MsgBoxStyle.Critical, "Error")
                Case "en"
                    MsgBox("backgroundDefault.jpg file is missing, please, use this program only with Dot Theme Creator Distribution", MsgBoxStyle.Critical, "Error")
            End Select
            End
        End Try


        'Develop Screen
        Me.Width = Screen.PrimaryScreen.Bounds.Width / 2 ' This is in half of screen with and middle able to move.
        Me.Height = Screen.PrimaryScreen.Bounds.Height / 2 + 20 ' The same fo above but with Height


        ' Uses the size set just above; with a 960x560 form the credential control lands at (423,
        ' 180).
        Logoncredential.Location = New Point(Me.Width / 2 - 57, Me.Height / 2 - 100)

        ' The buttons sit at fixed offsets from the right and bottom edges, so these lines must
        ' come after the form is sized.
        about.Location = New Point(Me.Width - 77, Me.Height - 66)
        apply.Location = New Point(Me.Width - 255, Me.Height - 66)
        restore.Location = New Point(12, Me.Height - 66)


        'Language to Use:
        Select Case languageapp
            Case "sp"
                apply.Text = "Usar este Logon"
                about.Text = "Acerca de"
                restore.Text = "Restaurar logon de Windows"
                ' The title shows Major.Minor.Build from the assembly version.
                Me.Text = "Logon a usar " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
            Case "en"
                apply.Text = "Use this logon"
                about.Text = "About"
                restore.Text = "Restore Windows logon"
                Me.Text = "Logon to use " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        End Select
    End Sub

    Private Sub about_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles about.Click
        Select Case languageapp
            Case "sp"
                MsgBox("LogonApplication es un software hecho por obvilix.example, esta es una versión especial que se distribuye con temas hechos con Dot Theme Creator." + vbCrLf + vbCrLf + "Las imágenes mostradas son de exclusiva responsabilidad de quienes comparten estos recursos.")
            Case "en"
                MsgBox("LogonApplication it's a software made by obvilix.example, this is a special version included with Dot Theme Creator." + vbCrLf + vbCrLf + "All images are distributed by own authors.")
        End Select
    End Sub

    Private Sub apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles apply.Click
        apply_logon()
    End Sub

    Private Sub restore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles restore.Click
        restaurar_logon()
    End Sub

    ''' <summary>
    ''' Setting OEMBackground to 0 turns the custom background off; the copied image file is left in
    ''' place. Writing under HKLM needs administrator rights. If the write fails, the method returns
    ''' before the lock and the program keeps running.
    ''' </summary>
    Sub restaurar_logon()
        ' //Deshabilitar custom logon
        Try
            My.Computer.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\Background").SetValue("OEMBackground", 0)
            Select Case languageapp
                Case "sp"
                    MsgBox("Logon Restaurado.", MsgBoxStyle.Information, "Logon")
                Case "en"
                    MsgBox("Restore completed.", MsgBoxStyle.Information, "Logon")
            End Select
        Catch
            Select Case languageapp
                Case "sp"
                    MsgBox("Error al restaurar, puede deberse a la falta de privilegios.", MsgBoxStyle.Critical, "Error")
                Case "en"
                    MsgBox("Restauring error, maybe you need more privileges", MsgBoxStyle.Critical, "Error")
            End Select
            Exit Sub
        End Try


        'Lock screen to see the changes:
        Try
            Dim lockscreen As System.Diagnostics.Process
            lockscreen = New System.Diagnostics.Process
            ' Runs rundll32 to call user32's LockWorkStation, which locks the session so the logon
            ' screen appears. Any failure to start the process is ignored.
            lockscreen.StartInfo.FileName = Environment.GetEnvironmentVariable("windir") + "\System32\rundll32.exe"

            lockscreen.StartInfo.Arguments = " user32.dll,LockWorkStation"
            lockscreen.Start()
        Catch
        End Try
        End 'end
    End Sub

    ''' <summary>
    ''' There are three steps: copy the image with overwrite, set the registry flag, then lock the
    ''' workstation and exit. A failure in either of the first two shows a message and returns, so
    ''' the success message only appears after both succeed.
    ''' </summary>
    Sub apply_logon()
        Try
            ' The copy is saved as backgroundDefault.jpg in the oobe\info\backgrounds folder,
            ' replacing any earlier file.
            My.Computer.FileSystem.CopyFile(logonPath, Environment.GetEnvironmentVariable("windir") + "\System32\oobe\info\backgrounds\backgroundDefault.jpg", True)
        Catch
            Select Case languageapp
                Case "sp"
                    MsgBox("Error al buscar el archivo para aplicar, asegurese que backgroundDefault.jpg se encuentre junto a este programa", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Case "en"
                    MsgBox("backgroundDefault.jpg file is missing, please, use this program only with Dot Theme Creator Distribution", MsgBoxStyle.Critical, "Error")
                    Exit Sub
            End Select
        End Try


        '//Activar custom logon
        Try
            ' The key is read through OpenSubKey, which opens it read-only, and written through
            ' CreateSubKey, which opens it writable. If the key does not exist, OpenSubKey returns
            ' Nothing and GetValue throws. That lands in the Catch block, which shows the
            ' privileges message.
            If My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\Background").GetValue("OEMBackground") = 0 Then
                My.Computer.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\Background").SetValue("OEMBackground", 1)
            End If
        Catch
            Select Case languageapp
                Case "sp"
                    MsgBox("Error al aplicar logon, esto puede deberse a la falta de privilegios.", MsgBoxStyle.Critical, "Error")
                Case "en"
                    MsgBox("Error aplying logon, maybe you need more privileges.", MsgBoxStyle.Critical, "Error")
            End Select
            Exit Sub
        End Try
        Select Case languageapp
            Case "sp"
                MsgBox("Logon Cambiado satisfactoriamente", MsgBoxStyle.Information, "Logon")
            Case "en"
                MsgBox("Logon installed successfuly.", MsgBoxStyle.Information, "Logon")
        End Select

        'Lock screen to see the changes:
        Try
            Dim lockscreen As New System.Diagnostics.Process
            lockscreen.StartInfo.FileName = Environment.GetEnvironmentVariable("windir") & "\System32\rundll32.exe"
            lockscreen.StartInfo.Arguments = " user32.dll,LockWorkStation"
            lockscreen.Start()
        Catch
        End Try
        End 'end
    End Sub
End Class
