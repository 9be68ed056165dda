''' <summary>
''' The start: DataImport.exe FormName opens the window for that form, and
''' DataImport.exe FormName Structure creates the form's template workbook.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        ReadConfig()
        Dim ObjImport As New DataImportUtility
        ObjImport.FormName = Args(0)
        If Args.Length > 1 AndAlso Args(1) = "Structure" Then
            ObjImport.CreateStructure(Args(0))
        Else
            Application.Run(ObjImport)
        End If
    End Sub

    ''' <summary>
    ''' Reads the program's config file into the window's shared settings.
    ''' </summary>
    Sub ReadConfig()
        With System.Configuration.ConfigurationManager.AppSettings
            DataImportUtility.ERPSharedPath = .Item("ERPSharedPath")
            DataImportUtility.IsFTPDataImport = CBool(.Item("IsFTPDataImport"))
            DataImportUtility.FTPURL = .Item("FTPURL")
            DataImportUtility.FTPPort = CInt(.Item("FTPPort"))
            DataImportUtility.FTPUserName = .Item("FTPUserName")
            DataImportUtility.FTPPwd = .Item("FTPPwd")
            DataImportUtility.LinuxDir = .Item("LinuxDir")
        End With
    End Sub
End Module
