' Compresses the pixel bytes of an image file into a CNS file using back-references to earlier
' bytes. The click handler reads the whole input into bytBUF and builds a 10-byte header in
' bytRET. BYTE_CMP then walks bytBUF from offset 54, at each position trying a long-distance match
' (SAME_CHECK1), then a short one (SAME_CHECK2), and otherwise appending a literal. The cursor
' fields lngBUF and lngRET are shared state that both check functions advance when they emit a
' token, so those functions depend on BYTE_CMP's loop. The finished bytRET is written to the input
' path minus its last four characters.
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Read cursor into bytBUF, moved past matched bytes by the check functions.
    ''' </summary>
    Dim lngBUF As Integer
    ''' <summary>
    ''' Write cursor into bytRET: the next free output index.
    ''' </summary>
    Dim lngRET As Integer
    Dim bytBUF() As Byte
    ''' <summary>
    ''' Output buffer, grown by SetNUM so its length ends at the last byte written.
    ''' </summary>
    Dim bytRET() As Byte


    ''' <summary>
    ''' Encodes bytBUF from index 54 into bytRET from index 10. Every token's first byte tells its
    ''' kind: 48 or 49 for a long match, 3 to 13 for a short match, 96 for a literal run.
    ''' </summary>
    Public Sub BYTE_CMP()
        Dim bytFIND As Boolean
        Dim lngCNT As Integer
        Dim lngPP As Integer

        ProgressBar1.Maximum = UBound(bytBUF)

        Try
            lngRET = 10
            lngBUF = 54

            Do While True

                ' Select Case True tests the cases in order and stops at the first True, so
                ' SAME_CHECK2 runs only when SAME_CHECK1 found nothing. Both change the cursors
                ' when they match.
                Select Case True
                '----------- 有効なデータでない場合は未処理で終了 ------------
                Case UBound(bytBUF) < lngBUF
                    Exit Sub

                '----------- 同じデータが並んでいるかどうか確認 --------------
                Case SAME_CHECK1()
                    ' A match token ends any literal run, so the next literal opens a fresh run
                    ' header.
                    lngCNT = 0
                    bytFIND = False

                '----------- 連続したデータだけかどうか確認 --------------
                Case SAME_CHECK2()
                    lngCNT = 0
                    bytFIND = False

                Case Else

                        ' Opens a new run when none is open or the current one holds 255 bytes,
                        ' reserving two header bytes at lngPP.
                        If (Not bytFIND Or lngCNT >= 255) Then

                            lngCNT = 0
                            bytFIND = True

                            lngPP = lngRET : lngRET += 2

                        End If

                        lngCNT += 1

                        ' The run header is rewritten after each byte. Because lngCNT stays in
                        ' 1..255, its first byte is always 96; for example, three literals give
                        ' 96, 3.
                        SetNUM(bytRET, lngPP, CByte(lngCNT \ 256 + 96))
                        SetNUM(bytRET, lngPP + 1, CByte(lngCNT Mod 256))
                        SetNUM(bytRET, lngRET, bytBUF(lngBUF))

                        lngRET += 1

                End Select

                ' Match functions leave lngBUF on the last matched byte, so this step moves past a
                ' token and a literal alike.
                lngBUF += 1
                If (lngBUF <= ProgressBar1.Maximum) Then ProgressBar1.Value = lngBUF

                Application.DoEvents()
            Loop

        Catch oError As Exception
            ' Any error shows its message and then ends the whole application.
            MessageBox.Show(oError.Message)
            End
        End Try

    End Sub


    ''' <summary>
    ''' Searches up to 65535 bytes back, never before index 54, and takes the earliest position
    ''' whose next 8 bytes equal those at lngBUF; this is not necessarily the longest match. It
    ''' extends the match to at most 256 bytes and emits 48 plus length\256, length Mod 256, then
    ''' the distance low and high. For example, 20 bytes matching 100 back give 48, 20, 100, 0, and
    ''' a 256-byte match gives 49, 0.
    ''' </summary>
    Public Function SAME_CHECK1() As Boolean
        Dim bytWRK As Boolean
        Dim lngCNT As Integer
        Dim lngPOS As Integer
        Dim lngIDX As Integer

        Try
            lngPOS = lngBUF - &HFFFF
            If lngPOS < 54 Then lngPOS = 54

            ' Stopping at lngBUF-3 keeps the distance at least 3. The source may still overlap the
            ' bytes being matched, which lets repeating patterns compress.
            For lngIDX = lngPOS To lngBUF - 3

                lngCNT = 0

                Do While lngCNT <= 7
                    ' Only the forward index needs a bound check, since lngIDX is always below
                    ' lngBUF.
                    If (UBound(bytBUF) < lngBUF + lngCNT OrElse _
                        bytBUF(lngIDX + lngCNT) <> bytBUF(lngBUF + lngCNT)) Then
                        Exit Do
                    End If

                    lngCNT += 1
                Loop

                If lngCNT > 7 Then
                    bytWRK = True
                    Exit For

                End If
            Next lngIDX

            ' Exit For left lngIDX on the matching position. Without a hit, the function returns
            ' the default False and leaves both cursors untouched.
            If bytWRK Then
                lngCNT = 0
                Do While lngCNT <= 255
                    If (UBound(bytBUF) < lngBUF + lngCNT OrElse _
                        bytBUF(lngIDX + lngCNT) <> bytBUF(lngBUF + lngCNT)) Then
                        Exit Do
                    End If

                    lngCNT += 1
                Loop
                SetNUM(bytRET, lngRET, CByte(lngCNT \ 256 + 48))
                SetNUM(bytRET, lngRET + 1, CByte(lngCNT Mod 256))
                SetNUM(bytRET, lngRET + 2, CByte((lngBUF - lngIDX) Mod 256))
                SetNUM(bytRET, lngRET + 3, CByte((lngBUF - lngIDX) \ 256))


                ' Leaves lngBUF on the last matched byte; BYTE_CMP's own increment steps past it.
                lngBUF += lngCNT - 1
                lngRET += 4
                Return True
            End If

        Catch oError As Exception
            MessageBox.Show(oError.Message)
            End
        End Try
    End Function


    ''' <summary>
    ''' Applies the same search over a 255-byte window, needing 5 equal bytes and extending to at
    ''' most 15. It emits two bytes: the length minus 2, and the distance from 1 to 255. For
    ''' example, 7 bytes matching 4 back give 5, 4.
    ''' </summary>
    Public Function SAME_CHECK2() As Boolean
        Dim bytWRK As Boolean
        Dim bytCNT As Byte
        Dim lngPOS As Integer
        Dim lngIDX As Integer

        Try
            lngPOS = lngBUF - 255
            If lngPOS < 54 Then lngPOS = 54

            For lngIDX = lngPOS To lngBUF - 1

                bytCNT = 0

                Do While bytCNT <= 4
                    If (UBound(bytBUF) < lngBUF + bytCNT OrElse _
                        bytBUF(lngIDX + bytCNT) <> bytBUF(lngBUF + bytCNT)) Then
                        Exit Do
                    End If

                    bytCNT += 1
                Loop

                If bytCNT > 4 Then
                    bytWRK = True
                    Exit For
                End If
            Next lngIDX

            If bytWRK Then
                bytCNT = 0
                Do While bytCNT <= 14
                    If (UBound(bytBUF) < lngBUF + bytCNT OrElse _
                        bytBUF(lngIDX + bytCNT) <> bytBUF(lngBUF + bytCNT)) Then
                        Exit Do
                    End If

                    bytCNT += 1
                Loop
                ' Subtracting 2 keeps this byte in 3..13, apart from the 48/49 and 96 markers.
                SetNUM(bytRET, lngRET, CByte(bytCNT - 2))
                SetNUM(bytRET, lngRET + 1, CByte(lngBUF - lngIDX))

                lngBUF += bytCNT - 1
                lngRET += 2
                Return True
            End If

        Catch oError As Exception
            MessageBox.Show(oError.Message)
            End
        End Try
    End Function


    ''' <summary>
    ''' Returns the byte as 0..255, or -1 when the index is out of range.
    ''' </summary>
    Private Function GetNUM(ByVal bytWRK() As Byte, ByVal lngIDX As Integer) As Integer
        Try
            Return bytWRK(lngIDX)
        Catch oError As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' ByRef is needed because ReDim Preserve replaces the array. The array grows to exactly
    ''' lngIDX+1 elements, and any skipped positions are left as zero.
    ''' </summary>
    Private Sub SetNUM(ByRef bytWRK() As Byte, ByVal lngIDX As Integer, ByVal bytVAL As Byte)
        If (UBound(bytWRK) < lngIDX) Then
            ReDim Preserve bytWRK(lngIDX)
        End If
        bytWRK(lngIDX) = bytVAL
    End Sub

    Private Function Get16BitRGB(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Integer

        ' Packs the colour into 5-6-5 bits. For example, 255, 128, 0 gives 31*2048 +
        ' (8064\255=31)*32 + 0 = 64480.
        Return (R * 31 \ 255) * 2048 + (G * 63 \ 255) * 32 + B * 31 \ 255
    End Function


    ''' <summary>
    ''' Reads byte by byte into the caller's array, sized to the file length; an empty file yields
    ''' an empty array. Any exception returns False.
    ''' </summary>
    Private Function バイナリ読込(ByVal strNAM As String, ByRef bytBUF() As Byte) As Boolean
        Dim oFile As FileStream
        Dim bytLEN As Integer
        Dim bytPOS As Integer

        Try
            oFile = New FileStream(strNAM, FileMode.Open, FileAccess.Read)
            bytLEN = oFile.Length - 1

            ReDim bytBUF(bytLEN)

            For bytPOS = 0 To bytLEN
                bytBUF(bytPOS) = CByte(oFile.ReadByte())
            Next bytPOS
            oFile.Close()

            Return True
        Catch oError As Exception
            Return False
        End Try
    End Function


    Private Function バイナリ書込(ByVal strNAM As String, ByVal bytBUF() As Byte, Optional ByVal lngPOS As Integer = 0) As Boolean
        Dim oFile As FileStream = Nothing
        Dim enuMODE As FileMode

        ' Position 0 creates or truncates the file. Any other position opens an existing file and
        ' overwrites from that offset without truncating.
        If (lngPOS = 0) Then enuMODE = FileMode.Create Else enuMODE = FileMode.Open

        Try
            oFile = New FileStream(strNAM, enuMODE, FileAccess.Write)

            If (lngPOS > 0) Then oFile.Position = lngPOS


            oFile.Write(bytBUF, 0, bytBUF.Length)

            oFile.Close()

            Return True

        Catch oError As Exception
            If (oFile IsNot Nothing) Then oFile.Close()
            Return False
        End Try
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strNAM As String
        Dim lngLEN As Integer

        ProgressBar1.Value = 0
        Label2.Text = ""

        ' Non-hex text in TextBox2 or TextBox3, or a value above FF, makes CByte throw, which
        ' lands in the Catch below.
        Try

            strNAM = TextBox1.Text
            ' FileLen throws on a missing file, so that case reaches the Catch rather than the
            ' not-found message.
            lngLEN = FileLen(strNAM) - 1

            ReDim bytBUF(lngLEN)
            ' Ten header bytes; BYTE_CMP appends from index 10.
            ReDim bytRET(9)

            If Not バイナリ読込(strNAM, bytBUF) Then
                MessageBox.Show("画像ファイルが見つかりません")
                Exit Sub
            End If


            ' Drops the last four characters, so a.bmp becomes a.
            strNAM = Mid(strNAM, 1, Len(strNAM) - 4)

            If (Dir(strNAM) <> "") Then
                If (MessageBox.Show("CNSファイルが既に存在します。" & vbCrLf & "上書きしてもいいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                    Kill(strNAM)
                Else
                    Label2.Text = "CNSファイルが既に存在します"
                    Exit Sub
                End If
            End If


            '`CNS`'
            bytRET(0) = &H60
            bytRET(1) = &H8

            bytRET(2) = 0
            bytRET(3) = 0

            '幅
            bytRET(4) = bytBUF(18)
            ' Takes the low two bytes of the little-endian width. Offsets 18 and 22 and the data
            ' start at 54 follow the standard BMP header layout.
            bytRET(5) = bytBUF(19)

            '高さ
            bytRET(6) = bytBUF(22)
            bytRET(7) = bytBUF(23)

            '色深度
            bytRET(8) = CByte("&H" & TextBox2.Text)
            '補正値
            bytRET(9) = CByte("&H" & TextBox3.Text)

            ' BYTE_CMP calls DoEvents, so a click processed there could otherwise re-enter and
            ' reset the shared buffers.
            Button1.Enabled = False
            BYTE_CMP()
            Button1.Enabled = True

            If Not バイナリ書込(strNAM, bytRET, 0) Then
                MessageBox.Show("CNSファイルを書き込めません")
                Exit Sub
            End If

            Label2.Text = "処理が終了しました"

        Catch oError As Exception
            MessageBox.Show(oError.Message)
            Exit Sub
        End Try

    End Sub

    Private Sub TextBox1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBox1.DragDrop
        Dim strNAME() As String
        strNAME = CType(e.Data.GetData(DataFormats.FileDrop), String())

        If (strNAME.Length > 0) Then
            ' Only the first dropped path is used.
            TextBox1.Text = strNAME(0)
        End If
    End Sub

    Private Sub TextBox1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TextBox1.DragEnter
        ' Copy is allowed only when the first dropped item is an existing file; otherwise the
        ' effect is left as it was.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            Dim strNAME() As String
            strNAME = CType(e.Data.GetData(DataFormats.FileDrop), String())

            If (strNAME.Length > 0) Then
                If File.Exists(strNAME(0)) Then
                    e.Effect = DragDropEffects.Copy
                End If
            End If

        End If
    End Sub

End Class
