''' <summary>
''' One shortcut button, stored in the settings as "Name:Color:Action:Target", e.g.
''' "ShortCut 1:Light Blue:Open Help File:None". Action is a label of the ShortCuts list; Target
''' names what Run Task / View ... act on ("None" otherwise).
''' </summary>
Public Class ShortCut
    Public Name As String = ""
    Public Color As String = "None"
    Public Action As String = "None"
    Public Target As String = "None"
    Public ShortCutBound As String = ""

    ''' <summary>
    ''' Reads one entry. An entry without exactly four fields throws, so the caller drops it.
    ''' </summary>
    Public Sub ShortCutSplitter(ByVal _entry As String)
        Dim fields() As String = Split(_entry, ":")
        If fields.Length <> 4 Then Throw New ArgumentException("Invalid shortcut entry: " & _entry)
        Name = fields(0)
        Color = fields(1)
        Action = fields(2)
        Target = fields(3)
        ShortCutBound = _entry
    End Sub

    ''' <summary>
    ''' Rebuilds ShortCutBound from the fields, in the form ShortCutSplitter reads.
    ''' </summary>
    Public Sub SetShortCutBound()
        ShortCutBound = Name & ":" & Color & ":" & Action & ":" & Target
    End Sub
End Class
