Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as a user does: shows it, fills its boxes, presses 変換 and answers the message boxes.
''' </summary>
Friend Class Window
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Form As New BMP2CNS.Form1

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Form.Show()
    End Sub

    Public Function Box(ByVal name As String) As Control
        Return Form.Controls(name)
    End Function

    ''' <summary>Writes picture.bmp, whose bytes from offset 54 on are the given ones; the program's output is picture.</summary>
    Public Function WriteBmp(ByVal body() As Byte) As String
        Dim bytes(53 + body.Length) As Byte
        bytes(0) = &H42 : bytes(1) = &H4D
        body.CopyTo(bytes, 54)
        Dim bmp = Output & ".bmp"
        IO.File.WriteAllBytes(bmp, bytes)
        Return bmp
    End Function

    Public ReadOnly Property Output As String
        Get
            Return Path.Combine(Folder, "picture")
        End Get
    End Property

    ''' <summary>
    ''' Presses 変換 and answers each message box it opens with the named button; returns their texts.
    ''' </summary>
    Public Function Convert(Optional ByVal answer As String = "OK") As List(Of String)
        Dim shown As New List(Of String)
        Dim answered As New List(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog In Application.OpenForms.OfType(Of Form)().ToList()
                        If dialog Is Form OrElse answered.Contains(dialog) Then Continue For
                        answered.Add(dialog)
                        shown.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = answer).PerformClick()
                    Next
                End Sub
            timer.Start()
            CType(Box("Button1"), Button).PerformClick()
        End Using
        Return shown
    End Function

    ''' <summary>Converts a BMP with the given bytes from offset 54 on, with the boxes as they start, and reads the output.</summary>
    Public Shared Function Pack(ByVal body() As Byte) As Byte()
        Using window As New Window
            window.Box("TextBox1").Text = window.WriteBmp(body)
            Assert.Empty(window.Convert())
            Return IO.File.ReadAllBytes(window.Output)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
