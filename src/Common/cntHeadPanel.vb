Namespace Global.cntHaedPanel
    ''' <summary>
    ''' ヘッダーパネル: 0 title, 1 program ID, 2 version, then the label and value pairs of store
    ''' (3, 4), terminal (5, 6) and operator (7, 8) with the operator's name (9).
    ''' </summary>
    Public Class cntHeadPanel
        Inherits UserControl

        ''' <summary>
        ''' Index meanings are as in the class summary. New values appear only after mcntHP_Disp is
        ''' called.
        ''' </summary>
        Public mcntHP_NAME(9) As String
        Private ReadOnly mlblName(9) As Label
        ' Left, top and width of each name.
        Private Shared ReadOnly mintPos(,) As Integer = {{8, 8, 640}, {680, 8, 120}, {810, 8, 190},
            {270, 66, 90}, {360, 66, 60}, {430, 66, 90}, {520, 66, 60}, {590, 66, 70}, {660, 66, 70}, {740, 66, 260}}

        Public Sub New()
            Size = New Size(1012, 96)
            BackColor = Color.FromArgb(&HEB, &HEB, &HEB)
            For intI As Integer = 0 To 9
                ' Label 0, the title, is 40 px high in 20 pt bold. The other labels are 24 px high
                ' in 12 pt regular.
                mlblName(intI) = New Label With {
                    .Location = New Point(mintPos(intI, 0), mintPos(intI, 1)),
                    .Size = New Size(mintPos(intI, 2), If(intI = 0, 40, 24)),
                    .Font = New Font("MS UI Gothic", If(intI = 0, 20.0!, 12.0!), If(intI = 0, FontStyle.Bold, FontStyle.Regular))}
                Controls.Add(mlblName(intI))
            Next
            mlblName(0).ForeColor = Color.Navy
        End Sub

        ''' <summary>
        ''' Clears all ten names and shows the empty header. Callers fill mcntHP_NAME afterwards and
        ''' call mcntHP_Disp again.
        ''' </summary>
        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 9
                mcntHP_NAME(intI) = ""
            Next
            mcntHP_Disp()
        End Sub

        ''' <summary>
        ''' Copies every name into its label, including empty ones, which blanks that label.
        ''' </summary>
        Public Sub mcntHP_Disp()
            For intI As Integer = 0 To 9
                mlblName(intI).Text = mcntHP_NAME(intI)
            Next
        End Sub
    End Class
End Namespace
