''' <summary>
''' Shows a print dialog form that edits a printer settings object of type EllaLix_Printersettings,
''' held in Cursettings and exposed through Printersetting. Load fills the controls from that
''' object, and each control's change handler writes its value back, except duplex, which is read
''' from the checkboxes by CalcDuplex only when OK is pressed. The stopfire flag makes the
''' page-range handlers ignore events that are raised by their own edits or by loading. The Advanced
''' button hands the object to the standard PrintDialog and reloads the form from what that dialog
''' returns.
''' </summary>
Public Class PrintDlgV2
    Private Cursettings As EllaLix_Printersettings = New EllaLix_Printersettings
    ''' <summary>
    ''' Starts True so the page handlers stay idle while Initfrm fills the controls, and Initfrm
    ''' clears it only at the end.
    ''' </summary>
    Private stopfire As Boolean = True
    Private Sub PrintDlgV2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call Initfrm()
    End Sub

    ''' <summary>
    ''' Reads every control's starting value from Cursettings, so a caller must set Printersetting
    ''' before the form loads for its values to appear.
    ''' </summary>
    Private Sub Initfrm()
        setduplex(Cursettings.Duplex)
        'default value
        Dim printername As String = Cursettings.PrinterName
        For Each sprinter As String In Printing.PrinterSettings.InstalledPrinters
            Printlist.Items.Add(sprinter)

            If sprinter = printername Then
                ' Setting SelectedIndex raises Printlist_SelectedIndexChanged, which writes the
                ' printer name back and may refresh the duplex boxes.
                Printlist.SelectedIndex = Printlist.Items.IndexOf(sprinter)
            End If
        Next
        Copies.Value = Cursettings.Copies

        PrinttoPDF.Checked = Cursettings.PrinttoPDF

        ' Both spinners' Value changes are ignored here because stopfire is still True.
        NumericUpDown2.Value = Cursettings.ToPage
        NumericUpDown2.Maximum = Cursettings.ToPage
        stopfire = False
    End Sub

    Private Sub Printlist_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Printlist.SelectedIndexChanged
        ' The old name is kept so an invalid choice can be undone right after IsValid is checked.
        Dim oldPrinter As String = Cursettings.PrinterName
        Cursettings.PrinterName = Printlist.SelectedItem
        If Not Cursettings.IsValid Then
            'if the printer is invalid revert back to the old printer selection
            Cursettings.PrinterName = oldPrinter
        End If
        ' For a printer that cannot duplex, the boxes are forced to Simplex, but
        ' Cursettings.Duplex keeps its stored value until OK overwrites it.
        If Cursettings.CanDuplex Then
            setduplex(Cursettings.Duplex)
        Else
            setduplex(Drawing.Printing.Duplex.Simplex)
        End If
    End Sub

    Private Sub Duplexchk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Duplexchk.CheckedChanged
        ' setduplex can set Duplexchk again and re-enter this handler, but the nesting ends
        ' because CheckedChanged fires only when the value really changes.
        setduplex(CalcDuplex)
    End Sub

    Private Sub Dplexflip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dplexflip.CheckedChanged
        setduplex(CalcDuplex)
    End Sub

    Private Sub Copies_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Copies.ValueChanged
        Cursettings.Copies = Convert.ToInt16(Copies.Value)
    End Sub

    Private Sub Advancedbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Advancedbtn.Click
        Dim printdlg As New PrintDialog()
        ' The assignment shows that EllaLix_Printersettings can be passed wherever standard
        ' PrinterSettings are expected.
        printdlg.PrinterSettings = Cursettings

        If (printdlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' The settings returned by the dialog replace the edited ones, so the printer list is
            ' emptied and the form refilled from them.
            Cursettings = printdlg.PrinterSettings
            ' Clearing first stops Initfrm from adding each installed printer a second time.
            Printlist.Items.Clear()
            Call Initfrm()

        End If
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Application.Exit()
        End
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Duplex is stored only here, taken from the two checkboxes.
        Cursettings.Duplex = CalcDuplex()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Each range handler sets stopfire while it changes the spinners, so their ValueChanged
        ' handlers do not run in the middle of the update.
        If stopfire = False Then
            stopfire = True
            If RadioButton1.Checked Then
                NumericUpDown1.Visible = False
                NumericUpDown1.Value = 1
                NumericUpDown2.Visible = False
                ' Spans page 1 to the spinner's Maximum, which Initfrm took from the loaded
                ' ToPage.
                NumericUpDown2.Value = NumericUpDown2.Maximum
                Label6.Visible = False
                Cursettings.FromPage = Convert.ToInt32(NumericUpDown1.Value)
                Cursettings.ToPage = Convert.ToInt32(NumericUpDown2.Value)
            End If
            stopfire = False
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If stopfire = False Then
            stopfire = True
            If RadioButton2.Checked Then
                NumericUpDown1.Visible = True
                NumericUpDown1.Value = 1
                NumericUpDown2.Visible = True
                NumericUpDown2.Value = NumericUpDown2.Maximum
                Label6.Visible = True
                Cursettings.FromPage = Convert.ToInt32(NumericUpDown1.Value)
                Cursettings.ToPage = Convert.ToInt32(NumericUpDown2.Value)
            End If
            stopfire = False
        End If
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If stopfire = False Then
            stopfire = True
            If RadioButton3.Checked Then
                NumericUpDown1.Visible = True
                NumericUpDown1.Value = 1
                NumericUpDown2.Visible = False
                NumericUpDown2.Value = 1
                Label6.Visible = False
                Cursettings.FromPage = Convert.ToInt32(NumericUpDown1.Value)
                ' Both ends come from NumericUpDown1, so a single page is printed.
                Cursettings.ToPage = Convert.ToInt32(NumericUpDown1.Value)
            End If
            stopfire = False
        End If
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        If stopfire = False Then
            stopfire = True
            ' In single-page mode the hidden end spinner follows the start. For example, moving
            ' the start to 4 also makes the end 4.
            If RadioButton3.Checked Then
                NumericUpDown2.Value = NumericUpDown1.Value
            Else
                ' Keeps the range ordered. For example, moving the start from 2 to 5 while the end
                ' is 3 raises the end to 5.
                If NumericUpDown2.Value < NumericUpDown1.Value Then
                    NumericUpDown2.Value = NumericUpDown1.Value
                End If
            End If
            Cursettings.FromPage = Convert.ToInt32(NumericUpDown1.Value)
            Cursettings.ToPage = Convert.ToInt32(NumericUpDown2.Value)
            stopfire = False
        End If
    End Sub

    Private Sub NumericUpDown2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown2.ValueChanged
        If stopfire = False Then
            stopfire = True
            ' An end below the start is pulled back up. For example, with the start at 4, an end
            ' of 2 becomes 4.
            If NumericUpDown2.Value < NumericUpDown1.Value Then
                NumericUpDown2.Value = NumericUpDown1.Value
            End If
            Cursettings.ToPage = Convert.ToInt32(NumericUpDown2.Value)
            Cursettings.FromPage = Convert.ToInt32(NumericUpDown1.Value)
            stopfire = False
        End If
    End Sub

    Public Sub setduplex(ByVal duplex As Drawing.Printing.Duplex)
        ' Default is shown as single-sided.
        If duplex = Drawing.Printing.Duplex.Default Then
            duplex = Drawing.Printing.Duplex.Simplex
        End If
        Select Case duplex
            Case Drawing.Printing.Duplex.Horizontal
                Duplexchk.Checked = True
                Dplexflip.Visible = True
                Dplexflip.Checked = True
            Case Drawing.Printing.Duplex.Vertical
                Duplexchk.Checked = True
                Dplexflip.Checked = False
                Dplexflip.Visible = True
            Case Drawing.Printing.Duplex.Simplex
                Duplexchk.Checked = False
                Dplexflip.Checked = False
                Dplexflip.Visible = False
        End Select
        ' The checkbox is hidden for printers that cannot duplex, but its checked state is still
        ' set from the value passed in.
        Duplexchk.Visible = Cursettings.CanDuplex
    End Sub

    Public Function CalcDuplex() As Drawing.Printing.Duplex
        Dim result As Drawing.Printing.Duplex
        If Duplexchk.Checked Then
            ' The flip box picks the duplex kind: checked gives Horizontal, unchecked gives
            ' Vertical.
            If Dplexflip.Checked Then
                result = Drawing.Printing.Duplex.Horizontal
            Else
                result = Drawing.Printing.Duplex.Vertical
            End If
        Else
            result = Drawing.Printing.Duplex.Simplex
        End If
        Return result
    End Function

    Private Sub PrinttoPDF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrinttoPDF.CheckedChanged
        Cursettings.PrinttoPDF = PrinttoPDF.Checked
    End Sub

    Private Sub threeholechk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles threeholechk.CheckedChanged
        Cursettings.ThreeHolePunch = threeholechk.Checked
    End Sub

    Private Sub InsertBlank_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertBlank.CheckedChanged
        Cursettings.ForceNewPage = InsertBlank.Checked
    End Sub

    Public Property Printersetting() As EllaLix_Printersettings
        Get
            Return Cursettings
        End Get
        Set(ByVal value As EllaLix_Printersettings)
            ' Replaces the edited object outright. Controls change only if Initfrm runs after
            ' this.
            Cursettings = value
        End Set
    End Property
End Class
