''' <summary>
''' Builds a grid of checkboxes at runtime for choosing which cylinders are paired, and keeps it in
''' step with engineData.cylinderOrder, which holds one bit field per pairing. The constructor runs
''' setupForm while setupFlag is True. setupForm creates and places the labels and checkboxes, loads
''' the stored pairings through setupCylinderPairing, and then hides the rows and columns beyond
''' numberOfCoilsAndInjectors. Setting Checked during that load raises CheckedChanged, but
''' computeCylinderPairing ignores the event until setupFlag is cleared. After that, each click
''' rebuilds all four bit fields and calls frmEthernet.WriteSetupBlock.
''' </summary>
Public Class frmCylinderPairing
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' The first index is the cylinder (0 to 7, shown as columns) and the second is the pairing (0
    ''' to 3, shown as rows), giving 32 checkboxes.
    ''' </summary>
    Private myCheckBox(7, 3) As CheckBox
    ''' <summary>
    ''' Index 0 is the heading, 1 to 4 label the pairing rows, and 5 to 12 head the cylinder
    ''' columns.
    ''' </summary>
    Private myLabel(12) As Label
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        setupForm()
        ' This is cleared only after setupForm has loaded the checkboxes, so the Checked changes
        ' made during loading do not write partial values back into engineData.
        setupFlag = False

        '================================================================================
        Me.Text = "Cylinder Pairing"

    End Sub


    '****************************************************************************************************
    Private Sub setupForm()
        Dim i As Integer
        Dim j As Integer
        Dim row As Integer

        Dim dataLeft As Integer
        Dim dataTop As Integer
        Dim labelTopOffset As Integer

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            End With
        Next i

        myLabel(0).Text = "Based on the TDC definitions, which cylinders are paired together?"
        myLabel(1).Text = "Pairing #1"
        myLabel(2).Text = "Pairing #2"
        myLabel(3).Text = "Pairing #3"
        myLabel(4).Text = "Pairing #4"

        For i = 5 To 12
            myLabel(i).TextAlign = ContentAlignment.MiddleCenter
            myLabel(i).Text = "Cylinder" & vbNewLine & "" & "#" & CStr(i - 4)
        Next i


        For row = 0 To UBound(myCheckBox, 1)
            For j = 0 To UBound(myCheckBox, 2)
                myCheckBox(row, j) = New CheckBox
                Controls.Add(myCheckBox(row, j))
                With myCheckBox(row, j)
                    .Text = ""
                    .Width = 20
                    AddHandler .CheckedChanged, AddressOf myCheckBoxCheckedChanged
                End With
            Next j
        Next row

        '================================================================================================
        '================================================================================================
        'Location the labels and the checkboxes on the form.
        '================================================================================================
        myLabel(0).Location = New Point(10, 20)

        ' Pairing rows stack downward from (100,100), each 10 px below the previous one.
        myCheckBox(0, 0).Location = New Point(100, 100)
        For j = 1 To UBound(myCheckBox, 2)
            myCheckBox(0, j).Location = New Point(100, myCheckBox(0, j - 1).Bottom + 10)
        Next j

        ' Cylinder columns run to the right along each row, 35 px past the previous checkbox's
        ' right edge.
        For j = 0 To UBound(myCheckBox, 2)
            For row = 1 To UBound(myCheckBox, 1)
                myCheckBox(row, j).Location = New Point(myCheckBox(row - 1, j).Right + 35, myCheckBox(0, j).Top)
            Next row
        Next j

        '================================================
        For row = 1 To 4
            myLabel(row).Location = New Point(10, myCheckBox(0, row - 1).Top + 3)
        Next row

        ' The cylinder headers sit in one line, 10 px above the first pairing row.
        dataTop = myCheckBox(0, 0).Top - myLabel(5).Height - 10
        '----------------------------------
        labelTopOffset = CInt((myLabel(5).Width / 2) - 5)



        For row = 5 To 12
            myLabel(row).Location = New Point(myCheckBox(row - 5, 0).Left - labelTopOffset, dataTop)
        Next row
        '-----------------------------------------------------------------------------
        Call setupCylinderPairing()
        ' Reused as the pairing count, rounded up, so 5 cylinders give 3 pairings and 7 give 4.
        labelTopOffset = CInt(Math.Ceiling(numberOfCoilsAndInjectors / 2))

        'There are only up to 4 pairings - even though there are up to 8 checkboxes in a row

        For j = 0 To UBound(myCheckBox, 2)
            ' Tag records 1 for a shown pairing row and 0 for a hidden one, for the checkbox pass
            ' below. With 6 cylinders, the pairing labels 1 to 3 show and label 4 is hidden.
            If j >= labelTopOffset Then
                myLabel(j + 1).Visible = False
                myLabel(j + 1).Tag = 0
            Else
                myLabel(j + 1).Visible = True
                myLabel(j + 1).Tag = 1
            End If
        Next j

        'Show only the cylinders in the system and then hide the remaining cylinders.
        For row = 0 To UBound(myCheckBox, 1)
            If row >= numberOfCoilsAndInjectors Then
                myLabel(5 + row).Visible = False
                myLabel(5 + row).Tag = 0
            Else
                myLabel(5 + row).Visible = True
                myLabel(5 + row).Tag = 1
            End If
        Next row

        'Only show those checkboxes that are in a cylinder column where the number of cylinders has been set in the system - based on Tag = 1
        For j = 0 To UBound(myCheckBox, 2)
            For row = 0 To UBound(myCheckBox, 1)
                ' A checkbox shows only when both its pairing row and its cylinder column are
                ' shown, so 6 cylinders leave a 6 by 3 block visible.
                If myLabel(j + 1).Tag = 1 And myLabel(5 + row).Tag = 1 Then
                    myCheckBox(row, j).Visible = True
                Else
                    myCheckBox(row, j).Visible = False
                End If
            Next row
        Next j
    End Sub
    Private Sub myCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Every checkbox shares this handler, so any single click recomputes every pairing before
        ' the setup block is written.
        Call computeCylinderPairing()
        Call frmEthernet.WriteSetupBlock()
    End Sub
    Private Sub computeCylinderPairing()
        Dim checkBoxValue As Byte
        Dim j As Integer
        Dim row As Integer

        If setupFlag = False Then
            For j = 0 To UBound(myCheckBox, 2)
                checkBoxValue = 0
                For row = 0 To UBound(myCheckBox, 1)
                    If myCheckBox(row, j).Checked = True Then
                        ' Each checked cylinder adds its bit. Cylinders 1 and 6 checked in one
                        ' pairing are rows 0 and 5, giving 1 + 32 = 33. Hidden checkboxes are
                        ' counted too.
                        checkBoxValue = checkBoxValue + (2 ^ row)
                    End If
                Next row
                ' All four entries are overwritten, including those for hidden pairing rows.
                engineData.cylinderOrder(j) = checkBoxValue
            Next j
        End If
    End Sub
    Private Sub setupCylinderPairing()
        Dim j As Integer
        Dim row As Integer
        Dim checkBoxValue As Byte

        For j = 0 To UBound(myCheckBox, 2)
            checkBoxValue = 0
            For row = 0 To UBound(myCheckBox, 1)
                'Has cylinder been paired - with the bit field of engineData. 
                '0x01 - means cylinder #1 is paired - 0x02 - means cylinder #2 is paired - etc.
                checkBoxValue = 2 ^ row
                ' The And result is nonzero only when this cylinder's bit is set, and nonzero
                ' converts to True. A stored value of 33 checks rows 0 and 5.
                If (checkBoxValue And engineData.cylinderOrder(j)) Then
                    myCheckBox(row, j).Checked = True
                Else
                    myCheckBox(row, j).Checked = False
                End If
            Next row
        Next j

    End Sub




End Class
