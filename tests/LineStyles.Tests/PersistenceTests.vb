' The persistence job: template strings and snapshots give the style back, and their rules.
Public Class PersistenceTests

    ''' <summary>
    ''' Builds a TemplateString from a type and its bare data part and passes it to restoreStyle, so
    ''' a test can supply field values without writing the "type;" prefix by hand.
    ''' </summary>
    Private Shared Function make(ByVal type As Type, ByVal data As String) As LineStyle
        Return PickLineStyle.restoreStyle(New LineStyle.TemplateString(type, data))
    End Function

    <Fact>
    Public Sub EveryStyleRoundTripsThroughItsTemplateStringAndSnapshot()
        ' Every prototype is rebuilt from text, then checked three ways: its text starts with its
        ' full type name and ";", the text alone restores the same type with identical text, and
        ' its snapshot restores an equal but separate object.
        For Each proto As LineStyle In PickLineStyle.styles
            ' The outlined style takes four fields (thickness, border and two dot-separated
            ' colours), and every other style takes two (thickness and one colour).
            Dim style As LineStyle = make(proto.GetType, If(TypeOf proto Is OutlinedLineStyle, "4,3,1.2.3,250.251.252", "7,10.20.30"))
            Dim text As String = style.getTemplateString.ToString
            Assert.StartsWith(proto.GetType.FullName & ";", text)
            Dim back As LineStyle = PickLineStyle.restoreStyle(New LineStyle.TemplateString(text))
            Assert.IsType(proto.GetType, back)
            Assert.Equal(text, back.getTemplateString.ToString)
            Dim fromSnapshot As LineStyle = PickLineStyle.restoreStyle(style.getSnapshot)
            Assert.IsType(proto.GetType, fromSnapshot)
            Assert.Equal(text, fromSnapshot.getTemplateString.ToString)
            Assert.NotSame(style, fromSnapshot)
        Next
    End Sub

    <Fact>
    Public Sub TemplateStringNeedsExactlyOneSeparatorAndMatchesTypeNamesInAnyCase()
        ' A ";" inside the data, a string with no ";" and a string with two ";" all throw, so the
        ' constructor needs exactly one separator.
        Assert.Throws(Of ArgumentException)(Function() New LineStyle.TemplateString(GetType(DottedLineStyle), "1;2"))
        Assert.Throws(Of ArgumentException)(Function() New LineStyle.TemplateString("LineStyles.DottedLineStyle"))
        Assert.Throws(Of ArgumentException)(Function() New LineStyle.TemplateString("a;b;c"))
        ' The surrounding spaces and the different letter case still find DottedLineStyle, and
        ' "2,1.2.3" yields thickness 2 and colour RGB(1,2,3).
        Dim t As New LineStyle.TemplateString(" lineStyles.dottedlinestyle ;2,1.2.3")
        Dim style As LineStyleBase = CType(PickLineStyle.restoreStyle(t), LineStyleBase)
        Assert.IsType(Of DottedLineStyle)(style)
        Assert.Equal(2, style.thickness)
        Assert.Equal(Color.FromArgb(1, 2, 3), style.color)
        ' An unknown type name makes restoreStyle return Nothing instead of throwing.
        Assert.Null(PickLineStyle.restoreStyle(New LineStyle.TemplateString("LineStyles.NoSuchStyle;1,0.0.0")))
    End Sub

    <Fact>
    Public Sub BadTemplateDataThrowsOnFieldCountAndOtherwiseKeepsDefaults()
        ' A dashed style needs two fields and an outlined one needs four, so a count of one or
        ' three throws.
        Assert.Throws(Of ArgumentException)(Function() make(GetType(DashedLineStyle), "3"))
        Assert.Throws(Of ArgumentException)(Function() make(GetType(OutlinedLineStyle), "3,1,0.0.0"))
        ' A thickness outside 1-10 stops before the colour; a bad colour falls back to black.
        Dim dashed As LineStyleBase = CType(make(GetType(DashedLineStyle), "11,255.0.0"), LineStyleBase)
        ' Thickness 11 is rejected and parsing stops there, so the default thickness 1 and black
        ' stay in place.
        Assert.Equal(1, dashed.thickness)
        Assert.Equal(Color.Black.ToArgb, dashed.color.ToArgb)
        ' Here thickness 4 is kept, but 256 does not fit a colour channel, so the colour stays
        ' black.
        dashed = CType(make(GetType(DashedLineStyle), "4,256.0.0"), LineStyleBase)
        Assert.Equal(4, dashed.thickness)
        Assert.Equal(Color.Black.ToArgb, dashed.color.ToArgb)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() dashed.thickness = 0)
        ' Outlined: a border over 5 stops there, leaving the colours at red and black.
        Assert.Equal("LineStyles.OutlinedLineStyle;2,0,255.0.0,0.0.0",
                     make(GetType(OutlinedLineStyle), "2,9,1.1.1,2.2.2").getTemplateString.ToString)
    End Sub

    <Fact>
    Public Sub SnapshotHoldsItsValuesAndOnlyRestoresItsOwnType()
        Dim dotted As New DottedLineStyle
        dotted.thickness = 6
        ' The snapshot keeps thickness 6 even after the style is changed to 2 afterwards.
        Dim snap As LineStyle.Snapshot = dotted.getSnapshot
        dotted.thickness = 2
        Assert.Equal(GetType(DottedLineStyle), snap.parentType)
        Assert.Equal(6, CType(PickLineStyle.restoreStyle(snap), LineStyleBase).thickness)
        ' procreate rejects a snapshot of any other type, and this holds in both directions
        ' between plain and outlined styles.
        Assert.Throws(Of ArgumentException)(Function() New NormalLineStyle().procreate(snap))
        Assert.Throws(Of ArgumentException)(Function() New NormalLineStyle().procreate(New OutlinedLineStyle().getSnapshot))
        Assert.Throws(Of ArgumentException)(Function() New OutlinedLineStyle().procreate(snap))
    End Sub

End Class
