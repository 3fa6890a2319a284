''' <summary>
''' Page and printer setup, and printing of the window last activated. The choices are kept in the
''' user defaults (dataset 0, group 1) under kLeft_Margin to kPaper_Source, 40 to 47, so they last
''' from one session to the next; the windows' print routines read them back through
''' Get_Printer_Settings.
''' </summary>
Friend Class clsPrinting

#Region "Setup"
    ''' <summary>
    ''' Shows the framework's page setup dialog seeded from the stored settings. OK stores the
    ''' margins (1/100 inch), orientation, paper, source and printer; Cancel changes nothing.
    ''' </summary>
    Friend Sub Page_Setup()
        Dim PageSetup As New PageSetupDialog
        PageSetup.PageSettings = Stored_Page_Settings()
        PageSetup.PrinterSettings = PageSetup.PageSettings.PrinterSettings
        ' The dialog shows metric margins in a metric culture and converts them back to 1/100 inch.
        PageSetup.EnableMetric = True
        If PageSetup.ShowDialog() = DialogResult.OK Then
            Store_Page_Settings(PageSetup.PageSettings)
        End If
        PageSetup.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the framework's print dialog on the stored printer. OK stores the printer chosen and
    ''' its paper and source.
    ''' </summary>
    Friend Sub Printer_Setup()
        Dim PrintSetup As New PrintDialog
        Dim Page As System.Drawing.Printing.PageSettings = Stored_Page_Settings()
        PrintSetup.PrinterSettings = Page.PrinterSettings
        PrintSetup.UseEXDialog = True
        If PrintSetup.ShowDialog() = DialogResult.OK Then
            Page.PrinterSettings = PrintSetup.PrinterSettings
            Store_Page_Settings(Page)
        End If
        PrintSetup.Dispose()
    End Sub
#End Region

#Region "Print"
    ''' <summary>
    ''' Prints the window last activated (PrintInfo.Form, set by each window's Activated handler).
    ''' Before any window has been activated there is nothing to print.
    ''' </summary>
    Friend Sub Print_Topic()
        If Len(PrintInfo.Form) = 0 Then
            MsgBox("Please select the data or results to print first.", vbInformation, MyApp.Title)
            Exit Sub
        End If
        AppLog.Add("Print_Topic(): " & PrintInfo.Form & " on " & Get_Printer_Settings()(0))
        Try
            Cursor.Current = Cursors.WaitCursor
            cForm_Action.Print_Specific_Form(PrintInfo.Form)
        Catch ex As Exception
            AppLog.Add("...Print failed: " & ex.Message)
            Dim ErrorMsg As String = "Sorry.  Can't print " & PrintInfo.Topic & ". "
            ErrorMsg = ErrorMsg & ex.Message
            MsgBox(ErrorMsg, vbInformation, MyApp.Title)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 printer name, 1 to 4 the left, right, top and bottom margins in 1/100 inch, 5
    ''' landscape as "True"/"False", 6 paper name and 7 paper source name. Numbers and the flag are
    ''' never blank: a missing or unreadable value gives 50 and "False". A blank or uninstalled
    ''' printer gives the default printer.
    ''' </summary>
    Friend Function Get_Printer_Settings() As String()
        Dim Settings(7) As String
        Dim Value As String

        Settings(0) = cVariables.Get_Base_Variable(kPrinter_Name, 1, 0, 0)
        Dim Installed As Boolean = False
        For Each Printer As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If Printer = Settings(0) Then Installed = True
        Next
        If Not Installed Then Settings(0) = New System.Drawing.Printing.PrinterSettings().PrinterName

        For i As Integer = 1 To 4
            Value = cVariables.Get_Base_Variable(kLeft_Margin + i - 1, 1, 0, 0)
            If IsNumeric(Value) Then Settings(i) = CInt(Value).ToString Else Settings(i) = "50"
        Next

        Value = cVariables.Get_Base_Variable(kLandscape, 1, 0, 0)
        Settings(5) = (Value = "True").ToString

        Settings(6) = cVariables.Get_Base_Variable(kPaper_Name, 1, 0, 0)
        Settings(7) = cVariables.Get_Base_Variable(kPaper_Source, 1, 0, 0)
        For i As Integer = 6 To 7
            If Settings(i) = "NULL" Then Settings(i) = ""
        Next

        Return Settings
    End Function
#End Region

#Region "Stored Settings"
    ''' <summary>
    ''' Builds page settings for the stored printer, with the stored margins, orientation, and the
    ''' paper and source matched by name (no match keeps the printer's default).
    ''' </summary>
    Private Function Stored_Page_Settings() As System.Drawing.Printing.PageSettings
        Dim S() As String = Get_Printer_Settings()
        Dim Printer As New System.Drawing.Printing.PrinterSettings
        Printer.PrinterName = S(0)
        Dim Page As New System.Drawing.Printing.PageSettings(Printer)
        Page.Margins = New System.Drawing.Printing.Margins(CInt(S(1)), CInt(S(2)), CInt(S(3)), CInt(S(4)))
        Page.Landscape = CBool(S(5))
        For Each Paper As System.Drawing.Printing.PaperSize In Printer.PaperSizes
            If Paper.PaperName = S(6) Then Page.PaperSize = Paper
        Next
        For Each Source As System.Drawing.Printing.PaperSource In Printer.PaperSources
            If Source.SourceName = S(7) Then Page.PaperSource = Source
        Next
        Return Page
    End Function

    Private Sub Store_Page_Settings(ByVal Page As System.Drawing.Printing.PageSettings)
        cVariables.Set_Base_Variable(Page.Margins.Left.ToString, kLeft_Margin, 1, 0, 0)
        cVariables.Set_Base_Variable(Page.Margins.Right.ToString, kRight_Margin, 1, 0, 0)
        cVariables.Set_Base_Variable(Page.Margins.Top.ToString, kTop_Margin, 1, 0, 0)
        cVariables.Set_Base_Variable(Page.Margins.Bottom.ToString, kBot_Margin, 1, 0, 0)
        cVariables.Set_Base_Variable(Page.Landscape.ToString, kLandscape, 1, 0, 0)
        cVariables.Set_Base_Variable(Page.PrinterSettings.PrinterName, kPrinter_Name, 1, 0, 0)
        Try
            cVariables.Set_Base_Variable(Page.PaperSize.PaperName, kPaper_Name, 1, 0, 0)
            cVariables.Set_Base_Variable(Page.PaperSource.SourceName, kPaper_Source, 1, 0, 0)
        Catch ex As Exception
            ' A printer that reports no paper or source keeps the stored names.
        End Try
        AppLog.Add("Printer settings stored: " & Join(Get_Printer_Settings(), ", "))
    End Sub
#End Region

End Class
