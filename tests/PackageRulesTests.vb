Imports System.Drawing
Imports PS4PKGViewerNS

''' <summary>The rules behind the package view: status line, size check, errors, icon fallback.</summary>
Public Class PackageRulesTests
    Private Shared Function Shown(ByVal maker As PackageMaker, Optional ByVal name As String = "Game.pkg") As MainForm
        Dim form = Open()
        ' Each call writes into a new temp folder; the file name (Game by default) starts the
        ' status line.
        Load(form, maker.Write(Path.Combine(TempDir(), name)))
        Return form
    End Function

    <Fact>
    Public Sub StatusTellsTypeOfficialOrFakeAndRegion()
        ' The region comes from the start of ContentId (EP as EU, JP as JP), while XX adds no
        ' region; an unofficial header reads as Fake, the debug field adds "DP", and category gp
        ' reads as Patch.
        Dim form = Shown(New PackageMaker With {.Official = False, .ContentId = "EP0000-CUSA12345_00-TESTPACKAGE00000"})
        Assert.Equal("Game ( Fake ) ( EU ) - v01.00 - System v5.05", Status(form))
        form = Shown(New PackageMaker With {.Debug = True, .ContentId = "JP0000-CUSA12345_00-TESTPACKAGE00000"})
        Assert.Equal("Game ( Official - DP ) ( JP ) - v01.00 - System v5.05", Status(form))
        form = Shown(New PackageMaker With {.Category = "gp", .AppVer = "01.02", .ContentId = "XX0000-CUSA12345_00-TESTPACKAGE00000"})
        Assert.Equal("Patch ( Official ) - v01.02 - System v5.05", Status(form))
    End Sub

    <Fact>
    Public Sub SizeCheckGoodBadAndFakeDlcUnlocker()
        Dim form = Shown(New PackageMaker)
        Assert.Equal("Good", Utils.m_pkgstatus)
        ' A size field smaller than the file gives Oversized and one far larger gives Undersized;
        ' a bad size also marks the package corrupted and turns the name label red.
        form = Shown(New PackageMaker With {.SizeField = 100})
        Assert.Equal("Bad ( Oversized )", Utils.m_pkgstatus)
        Assert.EndsWith(" ~ ( Corrupted Package )", Status(form))
        Assert.Equal(Color.FromArgb(255, 92, 92).ToArgb, form.LabelName.BackColor.ToArgb)
        form = Shown(New PackageMaker With {.Official = False, .SizeField = 1L << 40})
        Assert.Equal("Bad ( Undersized )", Utils.m_pkgstatus)
        ' An unofficial add-on whose size field is 0 gets no size verdict and is labelled a fake
        ' DLC unlocker instead.
        form = Shown(New PackageMaker With {.Official = False, .Category = "ac", .SizeField = 0})
        Assert.Equal("N/A ( Fake DLC Unlocker > Check Package Integrity )", Utils.m_pkgstatus)
        Assert.Equal("Addon\Theme ( Fake DLC Unlocker ) ( US ) - v01.00 - System v5.05", Status(form))
    End Sub

    <Fact>
    Public Sub FilesThatAreNotBasePackagesShowTheError()
        Dim d = TempDir()
        ' The 8-byte file and the 64 zero bytes get different messages; only the second carries
        ' the split-part hint, and c.pkg is never written.
        File.WriteAllBytes(Path.Combine(d, "a.pkg"), {&H7F, &H50, &H4B, &H47, 0, 0, 0, 0})
        File.WriteAllBytes(Path.Combine(d, "b.pkg"), New Byte(63) {})
        Dim form = Open()
        Load(form, Path.Combine(d, "a.pkg"))
        Assert.Equal("Not a valid PS4 package!", Status(form))
        Load(form, Path.Combine(d, "b.pkg"))
        Assert.Equal("Not a valid PS4 package! ( Make sure that this is a base PS4 package, not the splited one! )", Status(form))
        Load(form, Path.Combine(d, "c.pkg"))
        Assert.Equal("File not found!", Status(form))
        Assert.True(form.FileToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub IconFallsBackToTheTrophyFilesIcon()
        Dim form = Shown(New PackageMaker With {.Icon0 = False})
        ' Without icon0.png the icon is taken from the ICON0.PNG inside trophy00.trp; without
        ' either, pixel (4, 4) is fully transparent.
        Assert.Equal(PackageMaker.TrophyIconColor.ToArgb, CType(form.PictureBoxIcon.Image, Bitmap).GetPixel(4, 4).ToArgb)
        form = Shown(New PackageMaker With {.Icon0 = False, .Trophy = False})
        Assert.Equal(0, CType(form.PictureBoxIcon.Image, Bitmap).GetPixel(4, 4).A)
    End Sub

    <Fact>
    Public Sub ListIconsSitInTheMiddleOfTheirCanvas()
        Using wide As New Bitmap(10, 4)
            Using g As Graphics = Graphics.FromImage(wide)
                g.Clear(Color.Red)
            End Using
            ' Pixels (3, 8) and (12, 11) lie inside the placed 10×4 image, and (13, 8) just to its
            ' right stays transparent.
            Dim icon As Bitmap = Utils.SetBitmapBackgroundSize(wide, New Size(18, 18))
            Assert.Equal(Color.Red.ToArgb, icon.GetPixel(3, 8).ToArgb)
            Assert.Equal(Color.Red.ToArgb, icon.GetPixel(12, 11).ToArgb)
            Assert.Equal(0, icon.GetPixel(13, 8).A)
        End Using
    End Sub

    <Fact>
    Public Sub NamesPairWithTheRecordsFromParamSfoOn()
        Dim form = Shown(New PackageMaker With {.Icon0 = False})
        Dim bytes = File.ReadAllBytes(Utils.m_pkgfile)
        ' Skip(1) drops "All"; with Icon0 off only param.sfo and the trophy file remain.
        Dim entries = form.ExportFilesToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Skip(1).Select(Function(i) CType(i.Tag, Names)).ToList
        Assert.Equal({"param.sfo", "trophy/trophy00.trp"}, entries.Select(Function(n) n.Name))
        Assert.Equal(&H46535000, BitConverter.ToInt32(bytes, CInt(entries(0).Offset)))
        ' The trophy file is read big-endian, as BE wrote it, while param.sfo above is read
        ' little-endian, as Sfo's BinaryWriter wrote it.
        Assert.Equal(&HDCA24D00UI, CUInt(bytes(CInt(entries(1).Offset))) << 24 Or CUInt(bytes(CInt(entries(1).Offset) + 1)) << 16 Or CUInt(bytes(CInt(entries(1).Offset) + 2)) << 8 Or bytes(CInt(entries(1).Offset) + 3))
    End Sub
End Class
