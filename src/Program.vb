Module Program
    ''' <summary>
    ''' No argument shows the console report; "batch id" imports a batch; any other argument is the
    ''' id of one record to import.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal args As String())
        Dim importer As New DossierImporter(My.Settings.ApiBaseUrl, My.Settings.Username, IniFileHelper.ShiftAsciiHalf(My.Settings.Password))

        If args.Length = 0 Then
            importer.ShowConsoleReport()
        ElseIf args(0) = "batch" Then
            importer.ProcessBatch(CLng(args(1)))
        Else
            importer.ProcessDossier(CLng(args(0)))
        End If
    End Sub
End Module
