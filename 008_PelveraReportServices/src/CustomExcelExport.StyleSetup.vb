' Builds a minimal default stylesheet for the workbook and attaches it to the given styles part.
' One font, two fills and one border are created first. Single style-format and cell-format
' entries then point at index 0 of each of those lists, and the "Normal" style points at that
' style format. Because entries are referenced by position, the indices and Count values must stay
' in step with what is appended.
Imports DocumentFormat.OpenXml.Spreadsheet, DocumentFormat.OpenXml

Partial Public Class CustomExcelExport

    '''<summary>
    '''  Work book style setup process
    '''</summary>
    '''<param name="stylesPart">Work book style part</param>
    ''' <exclude />
    Private Sub WorkbookStylesPartGeneratorStyleSetup(ByVal stylesPart As DocumentFormat.OpenXml.Packaging.WorkbookStylesPart)
        ' Marking the x14ac prefix as ignorable lets consumers that do not understand those
        ' extensions skip them instead of rejecting the stylesheet.
        Dim obj_stylesheet1 = New Stylesheet() With {.MCAttributes = New MarkupCompatibilityAttributes() With {.Ignorable = "x14ac"}}
        ' Count is 1 because exactly one font is appended below. It becomes font index 0, which
        ' both cell formats reference.
        Dim obj_fonts1 = New Fonts() With {.Count = CType(1UI, UInt32Value), .KnownFonts = CType(True, BooleanValue)}
        Dim obj_font2 = New Font()
        Dim obj_fontSize1 = New FontSize() With {.Val = CType(11.0, DoubleValue)}
        Dim obj_color1 = New Color() With {.Theme = CType(1UI, UInt32Value)}
        Dim obj_fontName1 = New FontName() With {.Val = "Calibri"}
        Dim obj_fontFamilyNumbering1 = New FontFamilyNumbering() With {.Val = 2}
        Dim obj_fontScheme1 = New FontScheme() With {.Val = CType(FontSchemeValues.Minor, EnumValue(Of FontSchemeValues))}

        ' The font's children are appended in this sequence (size, color, name, family, scheme) to
        ' follow the element order that SpreadsheetML expects inside a font.
        obj_font2.Append(New OpenXmlElement() {obj_fontSize1})
        obj_font2.Append(New OpenXmlElement() {obj_color1})
        obj_font2.Append(New OpenXmlElement() {obj_fontName1})
        obj_font2.Append(New OpenXmlElement() {obj_fontFamilyNumbering1})
        obj_font2.Append(New OpenXmlElement() {obj_fontScheme1})

        obj_fonts1.Append(New OpenXmlElement() {obj_font2})

        ' Fill 0 with no pattern and fill 1 with Gray125 are the pair spreadsheet applications
        ' reserve at the start of the fill list, so any added custom fill would start at index 2.
        Dim obj_fills1 = New Fills() With {.Count = CType(2UI, UInt32Value)}

        Dim obj_fill1 = New Fill()
        Dim obj_patternFill1 = New PatternFill() With {.PatternType = CType(PatternValues.None, EnumValue(Of PatternValues))}

        obj_fill1.Append(New OpenXmlElement() {obj_patternFill1})

        Dim obj_fill2 = New Fill()
        Dim obj_patternFill2 = New PatternFill() With {.PatternType = CType(PatternValues.Gray125, EnumValue(Of PatternValues))}

        obj_fill2.Append(New OpenXmlElement() {obj_patternFill2})

        obj_fills1.Append(New OpenXmlElement() {obj_fill1})
        obj_fills1.Append(New OpenXmlElement() {obj_fill2})

        Dim obj_borders1 = New Borders() With {.Count = CType(1UI, UInt32Value)}

        ' Empty side elements describe a border with no lines; this becomes border index 0.
        Dim obj_border1 = New Border()
        Dim obj_leftBorder1 = New LeftBorder()
        Dim obj_rightBorder1 = New RightBorder()
        Dim obj_topBorder1 = New TopBorder()
        Dim obj_bottomBorder1 = New BottomBorder()
        Dim obj_diagonalBorder1 = New DiagonalBorder()

        obj_border1.Append(New OpenXmlElement() {obj_leftBorder1})
        obj_border1.Append(New OpenXmlElement() {obj_rightBorder1})
        obj_border1.Append(New OpenXmlElement() {obj_topBorder1})
        obj_border1.Append(New OpenXmlElement() {obj_bottomBorder1})
        obj_border1.Append(New OpenXmlElement() {obj_diagonalBorder1})

        obj_borders1.Append(New OpenXmlElement() {obj_border1})

        Dim obj_cellStyleFormats1 = New CellStyleFormats() With {.Count = CType(1UI, UInt32Value)}
        ' Style format 0 is the base that FormatId 0 in the cell format and the "Normal" style
        ' both refer to.
        Dim obj_cellFormat1 = New CellFormat() With {.NumberFormatId = CType(0UI, UInt32Value), .FontId = CType(0UI, UInt32Value), .FillId = CType(0UI, UInt32Value), .BorderId = CType(0UI, UInt32Value)}

        obj_cellStyleFormats1.Append(New OpenXmlElement() {obj_cellFormat1})

        Dim obj_cellFormats1 = New CellFormats() With {.Count = CType(1UI, UInt32Value)}
        ' Cell format 0 is the style applied to any cell that carries no style index.
        Dim obj_cellFormat2 = New CellFormat() With {.NumberFormatId = CType(0UI, UInt32Value), .FontId = CType(0UI, UInt32Value), .FillId = CType(0UI, UInt32Value), .BorderId = CType(0UI, UInt32Value), .FormatId = CType(0UI, UInt32Value)}

        obj_cellFormats1.Append(New OpenXmlElement() {obj_cellFormat2})

        Dim obj_cellStyles1 = New CellStyles() With {.Count = CType(1UI, UInt32Value)}
        ' BuiltinId 0 marks this as the built-in Normal style, tied to style format 0.
        Dim obj_cellStyle1 = New CellStyle() With {.Name = "Normal", .FormatId = CType(0UI, UInt32Value), .BuiltinId = CType(0UI, UInt32Value)}

        obj_cellStyles1.Append(New OpenXmlElement() {obj_cellStyle1})

        Dim obj_differentialFormats1 = New DifferentialFormats() With {.Count = CType(0UI, UInt32Value)}

        ' The sections are appended in the schema's required sequence; reordering them can make
        ' the file invalid.
        obj_stylesheet1.Append(New OpenXmlElement() {obj_fonts1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_fills1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_borders1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_cellStyleFormats1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_cellFormats1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_cellStyles1})
        obj_stylesheet1.Append(New OpenXmlElement() {obj_differentialFormats1})
        ' Assigning here replaces any stylesheet the part already held.
        stylesPart.Stylesheet = obj_stylesheet1
    End Sub

End Class
