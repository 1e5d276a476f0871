''' <summary>The packing rules of BYTE_CMP, each on a small BMP converted through the window.</summary>
Public Class PackingTests

    ''' <summary>
    ''' Yields first through first+count-1 as bytes, so first+count must stay at or below 256.
    ''' </summary>
    Private Shared Function Bytes(ByVal first As Integer, ByVal count As Integer) As Byte()
        Return Enumerable.Range(first, count).Select(Function(i) CByte(i)).ToArray()
    End Function

    Private Shared Function Packed(ByVal body() As Byte) As Byte()
        ' Drops the 10-byte header so that only the packed body is compared.
        Return Window.Pack(body).Skip(10).ToArray()
    End Function

    ''' <summary>0 to 255 packed as literals: a full run of 255, then a run of one.</summary>
    Private Shared ReadOnly Literals0To255 As Byte() = New Byte() {96, 255}.Concat(Bytes(0, 255)).Concat(New Byte() {96, 1, 255}).ToArray()

    <Fact>
    Public Sub NothingPastOffset54GivesTheHeaderAlone()
        Assert.Equal(New Byte() {&H60, &H8, 0, 0, 0, 0, 0, 0, &HF, 0}, Window.Pack({}))
    End Sub

    <Fact>
    Public Sub ALiteralRunStartsAnewAfter255Bytes()
        ' 256 distinct bytes give 96 255 and 255 literals, then 96 1 and the last byte.
        Assert.Equal(Literals0To255, Packed(Bytes(0, 256)))
    End Sub

    <Fact>
    Public Sub AShortReferenceHoldsTheLengthLessTwoAndTheDistanceUpTo15Bytes()
        ' Twenty AA bytes: one literal, then 13 1, which is length 15 (13 plus two) at distance 1,
        ' then four more literals: 1 + 15 + 4 = 20.
        Assert.Equal(New Byte() {96, 1, &HAA, 13, 1, 96, 4, &HAA, &HAA, &HAA, &HAA},
                     Packed(Enumerable.Repeat(CByte(&HAA), 20).ToArray()))
    End Sub

    <Fact>
    Public Sub ALongReferenceHoldsLengthAndDistanceAndAFull256ByteMatchAs49()
        Dim body = Bytes(0, 256).Concat(Bytes(0, 256)).Concat(Bytes(0, 20)).ToArray()
        ' The second copy matches 256 bytes back as 49 0 with distance 00 01 (256). Then 48 20
        ' copies 20 bytes from distance 00 02 (512).
        Assert.Equal(Literals0To255.Concat(New Byte() {49, 0, 0, 1, 48, 20, 0, 2}),
                     Packed(body))
    End Sub
End Class
