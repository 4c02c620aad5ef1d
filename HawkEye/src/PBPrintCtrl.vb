''' <summary>
''' A box on the quick plot (3D view, north arrow, custom picture or data table) that paints itself
''' on screen and on the printed page through QP_frmPlot.PaintPB.
''' </summary>
Public Class PBPrintCtrl
    Inherits PictureBox

    ''' <summary>One column of a table box: its header text ("Name|"), width and column index.</summary>
    Public Class MylistItems
        Public Itemstr As String
        Public Width As Single
        Public ItemIndex As Integer
    End Class

    Public Index As Integer
    Public strObject As String
    Public ImagePath As String = ""
    Public tblData As DataTable
    Public HD11() As MylistItems
    Public HD22() As MylistItems

    Public Sub New(ByVal Index As Integer, ByVal strObject As String)
        Me.Index = Index
        Me.strObject = strObject
        Name = strObject & Index
        Size = New Size(400, 500)
        BackColor = Color.White
        BorderStyle = BorderStyle.FixedSingle
    End Sub

    ''' <summary>Loads the table a list box shows (targets, casings or formations) with its column headers.</summary>
    Public Sub GetTblData()
        Dim ds = LT_Viewer.frm3D.DataSet_Target
        Dim src As DataTable, cols()() As String, u As String = IIf(LENUNIT, "(Ft)", "(m)")
        Select Case strObject
            Case "TARGETLIST" : src = ds.TARGETS : cols = {({"NAME", "Name|", ""}), ({"TVD", "TVD|", u}), ({"NS", "N/S|", u}), ({"EW", "E/W|", u})}
            Case "CASINGLIST"
                ' The list is of the work curve's casings, as the section draws them.
                LT_Viewer.frm3D.TblWellPathCasingTableAdapter.Connection.ConnectionString = ConnectString
                LT_Viewer.frm3D.TblWellPathCasingTableAdapter.FillByWellID(ds.tblWellPathCasing, indexWorkCurve)
                src = ds.tblWellPathCasing : cols = {({"Size", "Size|", "(in)"}), ({"Top Depth", "Top|MD|", u}), ({"Set Depth", "Set|MD|", u}), ({"Comment", "Comment|", ""})}
            Case "LITHOLOGYLIST"
                ' The list is of the work curve's formations, as the section draws them.
                LT_Viewer.frm3D.TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
                LT_Viewer.frm3D.TblWellpathFormationTableAdapter.FillByWellID_Eu(ds.tblWellpathFormation, indexWorkCurve)
                src = ds.tblWellpathFormation : cols = {({"Name", "Name|", ""}), ({"Top", "TVD Top|", u}), ({"Bottom", "TVD Bottom|", u})}
            Case Else : Exit Sub
        End Select
        tblData = src.DefaultView.ToTable(False, cols.Select(Function(c) c(0)).ToArray())
        HD11 = cols.Select(Function(c, i) New MylistItems With {.Itemstr = c(1), .Width = 1, .ItemIndex = i}).ToArray()
        HD22 = cols.Select(Function(c) New MylistItems With {.Itemstr = c(2)}).ToArray()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim frm As QP_frmPlot = TryCast(FindForm(), QP_frmPlot)
        If frm IsNot Nothing Then frm.PaintPB(Me, e.Graphics, strObject, QP_frmPlot.Outputto.Screen, ClientRectangle, 0, 0, True, e, ImagePath)
    End Sub
End Class
