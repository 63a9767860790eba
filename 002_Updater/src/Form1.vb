Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Installation folder set in Form1_Load. The downloaded installer is saved here, and both the
    ''' installer and the main program are started from here.
    ''' </summary>
    Dim strPath As String
    ''' <summary>
    ''' Installed version string read from the registry in Form1_Load. btnProvijeri_Click compares
    ''' it with the server version. It stays unset when Form1_Load falls back to the executable's
    ''' own folder.
    ''' </summary>
    Dim strVerzijaStara As String

    Private Sub webClient_DownloadFileCompleted(ByVal sender As Object, _
                ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles klijent.DownloadFileCompleted

        ' Runs when DownloadFileAsync finishes. A failed download goes to the Else branch, which
        ' restores the check caption so the user can try again.
        If e.Error Is Nothing Then
            lbOpis.Text = "Instaliram nadogradnju ..."
            progres.Value = 0
            ' Two progress steps: one after the installer starts and one after it exits.
            progres.Maximum = 2
            Dim updateProces As New Process()
            With updateProces
                .StartInfo.FileName = strPath & "\" & "PutniUpdateN4W.exe"
                .StartInfo.Arguments = "/VERYSILENT"
                .Start()
            End With
            progres.Value = progres.Value + 1
            ' Polls with DoEvents so the form keeps repainting while the installer runs. ExitCode
            ' is only valid once HasExited is true.
            While Not updateProces.HasExited
                Application.DoEvents()
            End While
            progres.Value = progres.Value + 1
            ' A nonzero exit code puts the button back into check mode. The main program is not
            ' launched in this case.
            If updateProces.ExitCode <> 0 Then
                MessageBox.Show("Instalacija nadogradnje nije završena: izlazni kod " & updateProces.ExitCode)
                lbOpis.Text = String.Empty
                btnProvijeri.Text = "Provijeri nadogradnju"
                btnProvijeri.Enabled = True
                Exit Sub
            End If
            MessageBox.Show("Nadogradnja je uspiješno završena.", _
                            "Nadogradnja", MessageBoxButtons.OK, MessageBoxIcon.Information)
            updateProces = New Process()
            With updateProces
                ' The main program is launched from the same folder only after a successful
                ' install, and then the updater closes itself.
                .StartInfo.FileName = strPath & "\" & "Putni nalog NET4WEB.exe"
                .Start()
            End With
            Me.Close()
        Else
            MessageBox.Show("Download nadogradnje nije završen: " & e.Error.Message)
            lbOpis.Text = String.Empty
            Me.Enabled = True
            btnProvijeri.Text = "Provijeri nadogradnju"
            btnProvijeri.Enabled = True
        End If
    End Sub 'webClient_DownloadFileCompleted

    Private Sub webClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles klijent.DownloadProgressChanged
        lbDoci.Text = CStr(e.ProgressPercentage) & " %"
        ' ProgressPercentage runs from 0 to 100, which matches the Maximum set before
        ' DownloadFileAsync.
        progres.Value = e.ProgressPercentage
    End Sub

    Private Sub btnProvijeri_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProvijeri.Click
        ' The button caption doubles as the form's state. The captions set elsewhere in this class
        ' must match these Case strings exactly, or a click does nothing.
        Select Case btnProvijeri.Text
            Case "Provijeri nadogradnju"
                Try
                    lbOpis.Text = "Kontaktiram poslužitelj ..."
                    progres.Value = 0
                    progres.Maximum = 2
                    Dim strVerzijaNova As String
                    Using mystream As Stream = klijent.OpenRead("http://download.example/Instalacije/PutninalogNET4WEB/Verzija.txt"), _
                          sr As New StreamReader(mystream)
                        ' Only the first line of the server file is used as the version.
                        strVerzijaNova = sr.ReadLine
                    End Using
                    Application.DoEvents()
                    lbOpis.Text = "Provjeravam verziju ..."
                    progres.Value = progres.Value + 1
                    ' Both version strings need at least four dot-separated integer parts. Fewer
                    ' parts or non-numeric text throws, and the Catch below shows the message.
                    Dim tokens() As String = strVerzijaNova.Split(".".ToCharArray())
                    Dim verzijaNova As New Version(CInt(tokens(0)), CInt(tokens(1)), _
                                                  CInt(tokens(2)), CInt(tokens(3)))
                    tokens = strVerzijaStara.Split(".".ToCharArray())
                    Dim verzijaStara As New Version(CInt(tokens(0)), CInt(tokens(1)), _
                                                  CInt(tokens(2)), CInt(tokens(3)))
                    If (verzijaNova > verzijaStara) Then
                        MsgBox("Nadogradnja za aplikaciju je pronađena na poslužitelju", MsgBoxStyle.Information)
                        btnProvijeri.Text = "Instaliraj nadogradnju"
                        LinkLabel1.Enabled = True
                        btnProvijeri.Enabled = True
                    Else
                        MsgBox("Nadogradnja za aplikaciju nije pronađena na poslužitelju", MsgBoxStyle.Information)
                    End If
                    lbOpis.Text = String.Empty
                    progres.Value = 0
                Catch ex As Exception
                    progres.Value = 0
                    lbOpis.Text = String.Empty
                    MsgBox(ex.Message)
                Finally
                    Me.Enabled = True
                End Try

            Case "Instaliraj nadogradnju"
                lbDoci.Text = String.Empty
                Dim uri As New Uri("http://download.example/Instalacije/PutninalogNET4WEB/PutniUpdateN4W.exe")
                progres.Value = 0
                progres.Maximum = 100
                lbOpis.Text = "Download nadogradnje ..."
                Application.DoEvents()
                ' The file goes to strPath under the same name that the completion handler later
                ' runs. The button stays disabled until the handler re-enables it on failure.
                klijent.DownloadFileAsync(uri, strPath & "\" & "PutniUpdateN4W.exe")
                btnProvijeri.Enabled = False
        End Select
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' CancelAsync may be called with no download pending. Any exception is ignored so that
            ' Close always runs.
            klijent.CancelAsync()
        Catch ex As Exception

        End Try
        Me.Close()
    End Sub

    Private Sub btnInstaliraj_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.putninalog.example/NET4WEB/Verzije.html")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim val As Object
        ' Looks for the path under the native registry view first, then under Wow6432Node.
        ' GetValue returns Nothing when the key is absent, which selects the next fallback.
        val = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Drabera\PutniNalogNET4WEB\Path", _
                                                "Path", Nothing)
        If Not val Is Nothing Then
            strPath = val.ToString()
            val = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Drabera\PutniNalogNET4WEB\Version", _
                                                "Version", Nothing)
            strVerzijaStara = val.ToString()
        Else
            val = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Drabera\PutniNalogNET4WEB\Path", _
                                                "Path", Nothing)
            If Not val Is Nothing Then
                strPath = val.ToString()
                val = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Drabera\PutniNalogNET4WEB\Version", _
                                                    "Version", Nothing)
                strVerzijaStara = val.ToString
            Else
                ' Last fallback is the executable's own folder, taken from the assembly CodeBase.
                ' Everything up to and including the first colon, plus the one character after it,
                ' is dropped.
                Dim directoryName As String = Path.GetDirectoryName( _
                                   System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
                Dim prefixCount As Integer = directoryName.IndexOf(":")
                strPath = directoryName.Substring(prefixCount + 2)
            End If
        End If

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Exactly one argument is examined. "1" sets the install caption and clicks the button, so
        ' it downloads and installs without the version check. "0", any other value, or a
        ' different argument count leaves the form waiting for the user.
        If My.Application.CommandLineArgs.Count = 1 Then
            Select Case My.Application.CommandLineArgs.Item(0).ToString
                Case "0"
                Case "1"
                    btnProvijeri.Text = "Instaliraj nadogradnju"
                    Application.DoEvents()
                    btnProvijeri.PerformClick()
            End Select
        End If
    End Sub
End Class
