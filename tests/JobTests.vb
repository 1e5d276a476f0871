Imports System.Diagnostics

Public Class JobTests

    <Fact>
    Public Sub TheStartedProgramKeepsItsWindowOpen()
        ' Starts the built program under mono by the local path of its assembly, quoted so that
        ' spaces survive, and with UseShellExecute off so that mono itself is the process
        ' launched.
        Using program = Process.Start(New ProcessStartInfo("mono", """" & New Uri(GetType(BMP2CNS.Form1).Assembly.CodeBase).LocalPath & """") With {.UseShellExecute = False})
            Try
                ' WaitForExit returns True if the process ended within 5000 ms, so the test passes
                ' only when the program is still running after five seconds.
                Assert.False(program.WaitForExit(5000), "the program ended at its start")
            Finally
                ' Kills the program so that it does not outlive the test.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWritesTheHeaderAndPackedPixelsBesideTheBmp()
        Using window As New Window
            Dim bmp = window.WriteBmp({1, 2, 3})
            Dim bytes = IO.File.ReadAllBytes(bmp)
            ' Sets the low bytes of the BMP width (offset 18) and height (offset 22); the expected
            ' output keeps 34 12 and 78 56 but drops 09 from offset 20.
            bytes(18) = &H34 : bytes(19) = &H12 : bytes(20) = &H9 : bytes(22) = &H78 : bytes(23) = &H56
            IO.File.WriteAllBytes(bmp, bytes)
            window.Box("TextBox1").Text = bmp
            window.Box("TextBox2").Text = "1A"
            ' The two hex boxes land as bytes 8 and 9 of the header, 1A and FF, and the lowercase
            ' "ff" is accepted.
            window.Box("TextBox3").Text = "ff"

            Assert.Empty(window.Convert())

            ' After the 10-byte header comes 60 03, a literal run of three, followed by the three
            ' body bytes.
            Assert.Equal(New Byte() {&H60, &H8, 0, 0, &H34, &H12, &H78, &H56, &H1A, &HFF, &H60, 3, 1, 2, 3},
                         IO.File.ReadAllBytes(window.Output))
            Assert.Equal(56, CType(window.Box("ProgressBar1"), ProgressBar).Value)
            Assert.Equal("処理が終了しました", window.Box("Label2").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnExistingOutputIsReplacedOnlyWhenTheUserSaysYes()
        Using window As New Window
            window.Box("TextBox1").Text = window.WriteBmp({7})
            IO.File.WriteAllBytes(window.Output, {1, 2})

            ' Answering No leaves the old {1, 2} file untouched and shows the message naming the
            ' existing file.
            Dim asked = window.Convert("No")
            Assert.Contains("上書きしてもいいですか？", Assert.Single(asked))
            Assert.Equal(New Byte() {1, 2}, IO.File.ReadAllBytes(window.Output))
            Assert.Equal("CNSファイルが既に存在します", window.Box("Label2").Text)

            Assert.Single(window.Convert("Yes"))
            ' With the boxes as they start, bytes 8 and 9 are 0F 00, then a one-byte literal run
            ' 60 01 07.
            Assert.Equal(New Byte() {&H60, &H8, 0, 0, 0, 0, 0, 0, &HF, 0, &H60, 1, 7}, IO.File.ReadAllBytes(window.Output))
            Assert.Equal("処理が終了しました", window.Box("Label2").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AMistakeShowsTheErrorAndWritesNothing()
        Using window As New Window
            Dim missing = Path.Combine(window.Folder, "missing.bmp")
            window.Box("TextBox1").Text = missing
            Assert.Contains(missing, Assert.Single(window.Convert()))

            window.Box("TextBox1").Text = window.WriteBmp({7})
            ' A directory named like the output makes the write fail, and Label2 stays empty.
            Directory.CreateDirectory(window.Output)
            Assert.Equal("CNSファイルを書き込めません", Assert.Single(window.Convert()))
            Assert.Equal("", window.Box("Label2").Text)

            window.Box("TextBox2").Text = "ZZ"
            Assert.Contains("ZZ", Assert.Single(window.Convert()))

            ' GetFiles lists only files, so this shows that no failed attempt left an output file
            ' beside the BMP.
            Assert.Equal({"picture.bmp"}, Directory.GetFiles(window.Folder).Select(Function(f) Path.GetFileName(f)))
        End Using
    End Sub

    <Fact>
    Public Sub DroppingAFileOffersACopyOnlyWhenItExistsAndPutsItsPathInTheBox()
        Using window As New Window
            Dim bmp = window.WriteBmp({7})
            Dim missingBmp = Path.Combine(window.Folder, "missing.bmp")
            Dim box = CType(window.Box("TextBox1"), IDropTarget)
            ' The drag carries the paths as FileDrop data and starts with an effect of None.
            Dim drag = Function(paths() As String) New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)

            ' The first path is missing, so the effect stays None even though the second path
            ' exists.
            Dim missing = drag({missingBmp, bmp})
            box.OnDragEnter(missing)
            Assert.Equal(DragDropEffects.None, missing.Effect)

            Dim present = drag({bmp, missingBmp})
            box.OnDragEnter(present)
            Assert.Equal(DragDropEffects.Copy, present.Effect)
            ' The drop puts the first path into the box.
            box.OnDragDrop(present)
            Assert.Equal(bmp, window.Box("TextBox1").Text)
        End Using
    End Sub
End Class
