Imports Oracle.DataAccess.Client

Namespace Global.frmMASTER_GET
    ''' <summary>
    ''' マスター検索ポップアップ: lists the rows of master mintInMaster (14: operators) of company
    ''' mintInKaisya. A pick sets mlngOutCD and mblnOutFlag; a cancel leaves mblnOutFlag False.
    ''' </summary>
    Public Class mfrmMASTER_GET
        Inherits Form

        Public mobjCmn As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Must be open before the form is shown, because the Load handler queries it straight
        ''' away.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mblnInCond1_Flag As Boolean
        Public mstrInCond1_Name As String
        Public mlngInCond1_From As Long
        Public mlngInCond1_To As Long
        Public mblnInCond2_Flag As Boolean
        Public mstrInCond2_Name As String
        Public mlngInCond2_From As Long
        Public mlngInCond2_To As Long
        ''' <summary>
        ''' Only 14 loads rows. Any other value leaves the list empty, so only a cancel can close
        ''' the dialog.
        ''' </summary>
        Public mintInMaster As Integer
        ''' <summary>
        ''' Bound to :KAISYA, so only that company's operators are listed.
        ''' </summary>
        Public mintInKaisya As Integer
        Public mblnOutFlag As Boolean
        Public mlngOutCD As Long

        Friend WithEvents lvwList As New ListView
        Friend WithEvents btnOK As New Button
        Friend WithEvents btnCancel As New Button

        Public Sub New()
            Text = "マスター検索"
            ClientSize = New Size(420, 400)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Font = New Font("MS UI Gothic", 12.0!)
            lvwList.SetBounds(8, 8, 404, 340)
            lvwList.View = View.Details
            lvwList.FullRowSelect = True
            lvwList.MultiSelect = False
            lvwList.HideSelection = False
            lvwList.Columns.Add("コード", 100)
            lvwList.Columns.Add("名称", 280)
            btnOK.SetBounds(212, 356, 96, 36)
            btnOK.Text = "決定"
            btnCancel.SetBounds(316, 356, 96, 36)
            btnCancel.Text = "取消"
            Controls.AddRange(New Control() {lvwList, btnOK, btnCancel})
            ' Enter acts as 決定 and Esc as 取消.
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub

        Private Sub mfrmMASTER_GET_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Reset on load, so closing without a pick reports False even after an earlier
            ' successful pick.
            mblnOutFlag = False
            lvwList.Items.Clear()
            If mintInMaster <> 14 Then Exit Sub
            Text = "担当者検索"
            Using cmd As New OracleCommand("SELECT CD, NAME FROM TANTO WHERE KAISYA = :KAISYA ORDER BY CD", mcnnMate)
                cmd.Parameters.Add("KAISYA", mintInKaisya)
                Using dr As OracleDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        ' Codes are shown zero-padded to five digits, so 42 appears as 00042.
                        ' Codes above 99999 show all their digits.
                        lvwList.Items.Add(New ListViewItem(New String() {Format(dr("CD"), "00000"), dr("NAME").ToString()}))
                    End While
                End Using
            End Using
            ' The first row is preselected, so pressing Enter right away picks it.
            If lvwList.Items.Count > 0 Then lvwList.Items(0).Selected = True
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, lvwList.DoubleClick
            ' With nothing selected, OK and double-click do nothing and the dialog stays open.
            If lvwList.SelectedItems.Count = 0 Then Exit Sub
            ' The item's Text is the first column, the formatted code, and CLng turns "00042" back
            ' into 42.
            mlngOutCD = CLng(lvwList.SelectedItems(0).Text)
            mblnOutFlag = True
            Close()
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            ' Closes without touching mlngOutCD, and mblnOutFlag stays False from the Load
            ' handler.
            Close()
        End Sub
    End Class
End Namespace
