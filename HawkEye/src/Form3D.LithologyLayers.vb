Imports System.IO
Imports TrueVision3D

' Form3D: the lithology (formation) layers, their planes and their library.
Partial Public Class Form3D
    ''' <summary>The default lithology names, by formation position, for imported formations without one.</summary>
    Public arrFormations() As String = {}
    ''' <summary>The folder of the lithology pattern images (the scene's textures).</summary>
    Public LithFolderPath As String = ApplicationPath & "\Textures\"
    ''' <summary>The lithology family imported lithologies are filed under.</summary>
    Public LithFamily As String = GetSetting(strAppName, "Lithology", "Family", "DEFAULT")
    Public blnShowLithText, blnLithBuildup As Boolean

    ''' <summary>Fills WBFormations with the lithology library's rows (the templates) and arrFormations with their names.</summary>
    Public Sub GetDefaultFormations(ByVal WBFormations As DataTable)
        TblLithologyTableAdapter.Connection.ConnectionString = ConnectString
        TblLithologyTableAdapter.Fill(WBFormations)
        arrFormations = WBFormations.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("LithologyName")).ToUpper).ToArray
    End Sub

    ''' <summary>Saves the formations and the lithology library of Lithology_Data.</summary>
    Public Sub Update_Lithology_Data()
        If Lithology_Data Is Nothing OrElse Lithology_Data.TblWellpathFormationTableAdapter Is Nothing Then Exit Sub
        With Lithology_Data
            .TblWellpathFormationTableAdapter.Connection.ConnectionString = ConnectString
            .TblWellpathFormationTableAdapter.Update(.DataSet.tblWellpathFormation)
            .TblLithologyTableAdapter.Connection.ConnectionString = ConnectString
            .TblLithologyTableAdapter.Update(.DataSet.tblLithology)
        End With
    End Sub

    ''' <summary>
    ''' Paints the formations from MinD to MaxD (their patterns, or their colours by parity, with their
    ''' names where blnShowLithText) on the lithology planes 2 and 3, sized to the span. With no span (a well
    ''' without formations) the planes get no bands and no height: none of the previous well's stay.
    ''' </summary>
    Public Sub UpdateLithologyDynamic()
        If Lithology_Data Is Nothing Then Exit Sub
        Dim span As Double = Math.Max(Lithology_Data.MaxD - Lithology_Data.MinD, 0), h As Integer = 512
        Dim file As String = Path.Combine(Path.GetTempPath, "HawkEyeLithology.bmp")
        Using bmp As New Bitmap(64, h), g As Graphics = Graphics.FromImage(bmp), f As New Font(strAnnotationFontName, 7)
            g.Clear(Color.White)
            Dim n As Integer = 0
            For Each r As DataRow In Lithology_Data.DataSet.tblWellpathFormation.Rows
                If r.RowState = DataRowState.Deleted OrElse span = 0 Then Continue For
                Dim y1 As Integer = CInt((r("Top") - Lithology_Data.MinD) / span * h), y2 As Integer = CInt((If(IsDBNull(r("Bottom")), r("Top"), r("Bottom")) - Lithology_Data.MinD) / span * h)
                Dim img As String = If(IsDBNull(r("Pattern")), "", LithFolderPath & CStr(r("Pattern")))
                If img <> "" AndAlso Not img.EndsWith(".bmp") Then img &= ".bmp"
                If img <> "" AndAlso IO.File.Exists(img) Then
                    Using pat As Image = Image.FromFile(img), b As New TextureBrush(pat)
                        g.FillRectangle(b, 0, y1, 64, y2 - y1)
                    End Using
                Else
                    Using b As New SolidBrush(If(n Mod 2 = 0, FEvenColor, FOddColor))
                        g.FillRectangle(b, 0, y1, 64, y2 - y1)
                    End Using
                End If
                If blnShowLithText Then g.DrawString(r("Name") & "", f, Brushes.Black, 1, y1 + 1)
                n += 1
            Next
            bmp.Save(file, Imaging.ImageFormat.Bmp)
        End Using
        Dim tex As Integer = TextureFactory.LoadTexture(file, "LithologyDynamic")
        Dim m As Integer = If(MatFactory("Lithology") = 0, MatFactory.CreateMaterial("Lithology"), MatFactory("Lithology"))
        MatFactory.SetDiffuse(m, 1, 1, 1, CSng(1 - LithologyTranslucency))
        For p As Integer = 2 To 3
            Plane(p).SetTexture(tex)
            Plane(p).SetMaterial(m)
            Plane(p).ScaleMesh(CSng(sngLithStretch * 0.05), CSng(span * 0.05), 1)
        Next
        blnForceUpdateProximity = True
        ActivateRenderTV()
    End Sub

    ''' <summary>Makes a lithology target of the formation row Index (blnClone: a clone of the target at IndTarget) and shows it.</summary>
    Public Sub ProcessAdd3DFormation(ByVal Index As Integer, ByVal blnClone As Boolean)
        Dim r As DataRow = Lithology_Data.DataSet.tblWellpathFormation.Rows(Index)
        Dim parent As Integer = If(blnClone AndAlso IndTarget > 0, XTARGETS(IndTarget).TargetInfo.TARG_ID, 0)
        Dim key As String = "DEFAULT|" & CurProject.LastStructure & "|" & CurProject.LastDrillingSite & "|" & CurProject.Project_ID & If(blnClone, "|LithClone", "|LithTarget")
        Dim texture As String = If(IsDBNull(r("Pattern")) OrElse CStr(r("Pattern")) = "", "softblue.bmp", CStr(r("Pattern")))
        Dim index3D As Integer = CreateNewTargetForProposal(CStr(r("Name")), "LITH", key, -1, -1, CDbl(r("Bottom")) - CDbl(r("Top")), -1, -1, parent,
                                                            Val(r("Dip_Angle") & ""), Val(r("Dip_Direction") & ""), TVD:=CDbl(r("Top")), strTexture:=texture)
        If index3D <= 0 Then Exit Sub
        IndTarget = index3D
        If chkBoxTargets IsNot Nothing AndAlso index3D <= chkBoxTargets.GetUpperBound(0) AndAlso chkBoxTargets(index3D) IsNot Nothing Then chkBoxTargets(index3D).Checked = True
        GetCenterSpace(Floorscale)
        ActivateRenderTV()
    End Sub
End Class
