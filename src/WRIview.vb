Imports System.Drawing.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Reads a .wri document, one whose first word is &amp;HBE31 or &amp;HBE32, either to show it in
''' Form1.RichTextBox1 or to build a text report of its internal tables. Both routines parse the
''' 128-byte header into the shared GetWRI and turn page numbers into byte offsets, marking a table
''' that shares a page with the next one as empty (-1). Both then resolve each font name against
''' installed faces and the fontList substitutes. viewWRI walks the paragraph table to build one
''' text run per entry and stages embedded pictures as files under the startup folder's write
''' subfolder. It then sets the control's text once and applies paragraph layout, pictures and
''' character formatting in that order, because each later step selects ranges by offsets into the
''' text already set. getWRIHeader walks the same structures but only prints them, with a summary of
''' objects and fonts placed in front.
''' </summary>
Module WRIview
    ''' <summary>
    ''' Each call of viewWRI or getWRIHeader refills this from the first 20 bytes of the file. fcMac
    ''' is then reduced by 128 in place, so after parsing it holds the text length, and the page
    ''' loops compare run ends against fcMac + 128 to get the header value back.
    ''' </summary>
    Private GetWRI As WRIheader
    'Write.ini font substitutes, filled by Form1_Load: row 0 the font name, row 1 its substitute
    Public fontList(,) As String
    'The ANSI code page that Asc and Chr use, one byte a character, so that the pictures' bytes
    'come through the strings unchanged
    Private ReadOnly WriEncoding As Encoding = Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
    ''' <summary>
    ''' Mirrors the first 20 bytes of the file in read order: seven Int16 words, the Int32 end of
    ''' text and the Int16 page number of the paragraph table. The trailing numbers on the reads
    ''' below give the byte offset reached after each one.
    ''' </summary>
    Private Structure WRIheader
        Friend wIdent As Short                'ID = &HBE31 or &HBE32
        Friend dty As Short                   '0 for document
        Friend wTool As Short
        Friend reserved1 As Short
        Friend reserved2 As Short
        Friend reserved3 As Short
        Friend reserved4 As Short
        Friend fcMac As Integer               'end of text
        Friend pnPara As Short                'page of the paragraph table
    End Structure
    ''' <summary>
    ''' One font table entry: the Int16 byte count, which is -1 for an entry that carries nothing
    ''' more, and the family byte. The name bytes that follow are read separately into a string.
    ''' </summary>
    Private Structure FFNTB
        Friend Length As Short                'size
        Friend Family As Byte
    End Structure

#Region "Main procedure"
    ''' <summary>
    ''' Renders File1 into Form1.RichTextBox1 and sets the status label. sTab = 1 paints the
    ''' background of paragraphs containing a tab red, and rTab = 1 turns each tab into a space. The
    ''' control's text is set once from the paragraph runs. Every later step selects ranges by
    ''' character offsets into that text, so paragraph layout, picture pasting and character
    ''' formatting must follow it in this order. Pictures are staged as files named after the
    ''' document under Application.StartupPath\write and are deleted after pasting.
    ''' </summary>
    Public Sub viewWRI(File1 As String, sTab As Integer, rTab As Integer)
        '------------------------------------------------------------------------------
        Dim TextRTB As String
        Dim Buffer() As Byte
        Dim FootnoteTable, SectionProperty, SectionTable, PageTable, FontTable, DocumentSize, CharTable, ParaTable As Integer
        Dim ObPosition() As Integer = Nothing
        Dim ImgFile() As String = Nothing
        Dim Fonts() As FFNTB
        Dim FontString() As String
        Dim FontString2() As String
        Dim FontsNum As Short
        Dim i, j, TempC, C2 As Integer
        Dim ObPosLast As Integer
        Dim TempB As Byte
        Dim C3 As Short
        Dim ReadPos As Integer
        Dim CurByte As Byte
        Dim K1, TextPos, CharIdx As Integer
        Dim Temp, Temp1, Temp2 As String
        Dim RichString As String = ""
        Dim TxtLines() As String = Nothing
        Dim LineStart() As Integer = Nothing
        Dim LineEnd() As Integer = Nothing
        Dim Par() As Integer = Nothing
        Dim indent() As Integer = Nothing
        Dim findent() As Integer = Nothing
        Dim sp() As Integer = Nothing
        Dim LineCount() As Integer = Nothing
        Dim TabEntry() As Integer = Nothing
        Dim CellPos, LinesCount As Integer
        Dim Bold, Italic, Underline As Short
        Dim SuperOffset As Integer
        Dim Alignment, RightIndent, LeftIndent, FirstIndent, LineSpacing, HiByte, TempI As Short
        Dim FontIndex, FontSize As Short
        Dim B1 As Byte
        Dim TableTag() As String = New String(8) {}
        Dim TablePos() As Integer = New Integer(8) {}
        Dim LineCounter As Integer
        Dim ParStart() As Integer = Nothing
        Dim ParLength() As Integer = Nothing
        Dim ParAlign() As Integer = Nothing
        Dim ParRightIndent() As Integer = Nothing
        Dim ParLeftIndent() As Integer = Nothing
        Dim ParTabs As Integer()() = Nothing
        Dim ParHang() As Integer = Nothing
        Dim ParSpacing() As Integer = Nothing
        Dim ParHasTab() As Integer = Nothing
        Dim B3 As Integer
        Dim ReadString As String
        Dim ImageCounter As Short
        Dim DefaultFont As String
        Dim bmpCounter, dibCounter, wmfCounter, OleCount, ddbCounter As Integer
        Dim FoundInList As Boolean
        Dim FontExists As Boolean
        Dim LeftMargin, TextWidth, RightMargin, PageWidth As Integer
        Dim LastCharPos, TabRefer, TextOffset As Integer
        Dim F1 As Integer
        Dim TempL As Integer
        Dim Clip1 As IDataObject
        Dim img As System.Drawing.Image
        Dim ObFound, StyleVal, CharCode, X4 As Integer
        Dim TrimStart, TrimLength, TrimChar, SelBegin As Integer
        Dim TrimText As String
        Dim NewFont As Font
        ' Used only for its Name, which prefixes the staged picture files: report.wri gives
        ' report.wri.1.wmf, report.wri.1.bmp and so on.
        Dim FileStart As New IO.FileInfo(File1)
        ' Two readers share the file. fsWri steps through the 128-byte table pages entry by entry,
        ' while fsWri2 seeks to the text and property bytes each entry points at, so those seeks
        ' never move fsWri away from the next entry. FileShare.Read lets both handles be open at
        ' once.
        Dim fsWri As IO.BinaryReader = New IO.BinaryReader(IO.File.Open(File1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))
        Dim fsWri2 As IO.BinaryReader = New IO.BinaryReader(IO.File.Open(File1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))
        '------------------------------------------------------------------------------

        LockWindowUpdate(CInt(Form1.Handle))

        ImageCounter = 0
        LineCounter = 0
        TextRTB = ""
        LinesCount = -1
        ' Margins in points used when the file has no section property; a section property
        ' replaces both.
        LeftMargin = 10
        RightMargin = 12
        'Open file
        GetWRI.wIdent = fsWri.ReadInt16() '2
        GetWRI.dty = fsWri.ReadInt16() '4
        GetWRI.wTool = fsWri.ReadInt16() '6
        GetWRI.reserved1 = fsWri.ReadInt16() '8
        GetWRI.reserved2 = fsWri.ReadInt16() '10
        GetWRI.reserved3 = fsWri.ReadInt16() '12
        GetWRI.reserved4 = fsWri.ReadInt16() '14
        GetWRI.fcMac = fsWri.ReadInt32() '18
        GetWRI.pnPara = fsWri.ReadInt16() '20

        ' wIdent is a signed Short, so &HBE31 reads as a negative number. Hex of a Short gives its
        ' four-digit two's-complement form, which is why the test compares hex text rather than
        ' numbers. Any other identifier ends the call with nothing shown and both readers closed.
        If Hex(GetWRI.wIdent) <> "BE31" And Hex(GetWRI.wIdent) <> "BE32" Then
            LockWindowUpdate(0)
            fsWri.BaseStream.Close()
            fsWri2.BaseStream.Close()
            Exit Sub
        End If

        ' Takes away the 128-byte header so that fcMac becomes the number of text bytes: a header
        ' value of 1000 leaves 872. The text itself starts right after the header, at file offset
        ' 128.
        GetWRI.fcMac = GetWRI.fcMac - 128
        ' Page numbers count 128-byte records, so page 9 becomes byte offset 1152. Every table
        ' offset below is derived the same way.
        ParaTable = GetWRI.pnPara * 128
        ' The next five Int16 words, at bytes 20 to 29, are the page numbers of the footnote,
        ' section property, section table, page table and font tables. Then 66 bytes are skipped,
        ' so the last word comes from bytes 96 and 97.
        j = fsWri.ReadInt16()
        FootnoteTable = j * 128 'footnote table (not typical for Write)
        j = fsWri.ReadInt16()
        SectionProperty = j * 128 'section property
        j = fsWri.ReadInt16()
        SectionTable = j * 128 'section table
        j = fsWri.ReadInt16()
        PageTable = j * 128 'page table
        j = fsWri.ReadInt16()
        FontTable = j * 128 'font table
        Buffer = fsWri.ReadBytes(66)
        j = fsWri.ReadInt16()
        DocumentSize = j * 128 'document size in pages
        ' Tables follow one another, so a table that starts on the same page as the next one holds
        ' nothing and is marked -1. Each check compares against the next table's still unchanged
        ' value. -1 is the test every later part uses to skip a table.
        If ParaTable = FootnoteTable Then ParaTable = -1
        If FootnoteTable = SectionProperty Then FootnoteTable = -1
        If SectionProperty = SectionTable Then SectionProperty = -1
        If SectionTable = PageTable Then SectionTable = -1
        If PageTable = FontTable Then PageTable = -1
        If FontTable = DocumentSize Then FontTable = -1
        'Determine start of the character table
        CharTable = CInt((GetWRI.fcMac + 128 + 127) / 128)
        CharTable = CharTable * 128      'convert to start of a 128 byte record
        fsWri.BaseStream.Position = CharTable + 1 - 1
        TempB = fsWri.ReadByte() 'read the first byte of the record
        ' The record is kept only if its first byte is &H80 and it is not the paragraph table.
        ' Otherwise the character table is taken to start one record earlier, e.g. 1152 becomes
        ' 1024.
        If CharTable = ParaTable Or TempB <> &H80 Then
            CharTable = CharTable - 128                       'remove empty last record
        End If
        'File Header ready
        'Font Table
        fsWri.BaseStream.Position = FontTable + 1 - 1
        ' The font table starts with an Int16 count, and the entries follow back to back. Index 0
        ' of the three font arrays stays unused, so entry j sits at index j and a font index n
        ' from the character properties names entry n + 1.
        FontsNum = fsWri.ReadInt16() 'number of font names in the font table
        ReDim Fonts(FontsNum), FontString(FontsNum), FontString2(FontsNum)
        For j = 1 To FontsNum
            Fonts(j).Length = fsWri.ReadInt16() 'size
            Fonts(j).Family = fsWri.ReadByte()
            If Fonts(j).Length <> -1 Then
                ' Length counts the family byte already read plus the name bytes, so Length - 1
                ' bytes remain. Left then drops the last character, the name's terminating byte.
                ' For example, Length 7 reads 6 bytes and keeps a 5-character name.
                Buffer = fsWri.ReadBytes(Fonts(j).Length - 1)
                Temp = WriEncoding.GetString(Buffer)
                ' R E A D  F O N T N A M E
                FontString(j) = Left(Temp, Len(Temp) - 1)
                FontString2(j) = FontString(j)
                ' Follows the substitute chain. While the current name is not installed, it is
                ' replaced by its fontList substitute and the step is appended to FontString2 as
                ' "name/substitute". The loop ends when a name is installed or has no entry in row
                ' 0 of fontList, and FontString then holds the name used for display.
                Do
                    FontExists = IsFontInstalled(FontString(j))
                    If Not FontExists Then
                        FoundInList = False
                        ' fontList has two rows, so GetUpperBound(1) is its last column. The first
                        ' column whose row-0 name matches exactly wins.
                        For i = 0 To fontList.GetUpperBound(1)
                            If (fontList(0, i) = FontString(j)) Then
                                FontString(j) = fontList(1, i)
                                FontString2(j) = FontString2(j) & "/" & FontString(j)
                                FoundInList = True
                                Exit For
                            End If
                        Next i
                        If Not FoundInList Then Exit Do
                    Else
                        Exit Do
                    End If
                Loop
                ' FontString2 carries the markers the status code reads: "*" means the font is
                ' used, and "-" means no installed face was found. The first entry is the default,
                ' so it always gets "*" and, if missing, ends in "*-". Later entries get "*" only
                ' when used, after any "-", giving "-*".
                If j = 1 Then FontString2(j) = FontString2(j) & "*"
                If Not FontExists Then FontString2(j) = FontString2(j) & "-"
            Else
                'Missing fonts are -1; no other information
                fsWri.BaseStream.Position = FontTable + 128 - 1
                TempB = fsWri.ReadByte()
            End If
        Next
        ' The first font is the document default. It becomes the control's font before any text is
        ' set and is used again for every run whose font index is 0.
        Form1.RichTextBox1.Font = New Font(FontString(1), 12, FontStyle.Regular)
        Form1.RichTextBox1.SelectionFont = New Font(FontString(1), 12, FontStyle.Regular)
        DefaultFont = FontString(1)

        'sort the table positions
        TableTag(1) = "pnpara"
        TableTag(2) = "pnfntb"
        TableTag(3) = "pnsep"
        TableTag(4) = "pnsetb"
        TableTag(5) = "pnpgtb"
        TableTag(6) = "pnffntb"
        TableTag(7) = "pnmac"
        TableTag(8) = "pnchar"
        TablePos(1) = ParaTable
        TablePos(2) = FootnoteTable
        TablePos(3) = SectionProperty
        TablePos(4) = SectionTable
        TablePos(5) = PageTable
        TablePos(6) = FontTable
        TablePos(7) = DocumentSize
        TablePos(8) = CharTable
        For i = 1 To 8
            For j = 1 To 8
                If TablePos(i) < TablePos(j) Then
                    TempC = TablePos(i)
                    TablePos(i) = TablePos(j)
                    TablePos(j) = TempC
                    Temp = TableTag(i)
                    TableTag(i) = TableTag(j)
                    TableTag(j) = Temp
                End If
            Next
        Next
        ' SEEK /GET document properties
        ' ============================================
        If SectionProperty > -1 Then
            ' SECTION PROPERTY PART
            ' ============================================
            i = SectionProperty + 1
            ' The section property is a count byte followed by that many bytes; ReadPos 1 is the
            ' first byte after the count. Widths are little-endian twips divided by 20 into
            ' points: a page width of 12240 gives 612, a left margin of 1800 gives 90 and a text
            ' width of 8640 gives 432.
            fsWri.BaseStream.Position = i - 1
            B1 = fsWri.ReadByte()
            Buffer = fsWri.ReadBytes(B1)
            Temp = WriEncoding.GetString(Buffer)
            For ReadPos = 1 To B1
                CurByte = Asc(Mid(Temp, ReadPos))
                Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                If ReadPos = 5 Then
                    PageWidth = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                ElseIf ReadPos = 13 Then
                    LeftMargin = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                ElseIf ReadPos = 15 Then
                    TextWidth = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                End If
            Next
            ' The right margin is whatever the page width leaves beside the left margin and the
            ' text: 612 - (90 + 432) = 90.
            RightMargin = PageWidth - (LeftMargin + TextWidth)
        End If
        If ParaTable > -1 Then
            ' TEXT PROPERTY PART 
            ' ============================================ 
            i = ParaTable + 1
            ' i is one-based, so i - 1 is the file offset of the current 128-byte page. Each page
            ' starts with the Int32 offset of its first character and holds six-byte entries
            ' (Int32 end offset, Int16 property offset). The entry count sits in the page's last
            ' byte, which is read first before returning to the start.
            Do
                fsWri.BaseStream.Position = i + 127 - 1
                TempB = fsWri.ReadByte()
                fsWri.BaseStream.Position = i - 1
                TempC = fsWri.ReadInt32()
                For j = 1 To TempB
                    C2 = fsWri.ReadInt32()
                    C3 = fsWri.ReadInt16()
                    ' Runs are contiguous: each starts where the previous one ended, because TempC
                    ' is set to C2 after every entry. So C2 - TempC is the run length in bytes,
                    ' and fsWri2 reads exactly those bytes.
                    ReadPos = C2 - TempC
                    fsWri2.BaseStream.Position = TempC + 1 - 1
                    Buffer = fsWri2.ReadBytes(ReadPos)
                    Temp = WriEncoding.GetString(Buffer)
                    F1 = 0
                    ' Runs whose first byte is 136, 228 or 227, and runs containing the class-name
                    ' strings or byte markers tested below, are treated as objects and flagged
                    ' with F1. The tests are independent, so a run that matches several of them
                    ' takes a picture number from each match.
                    If Left(Temp, 1) = Chr(136) Then
                        ' The picture data runs from the first occurrence of this four-byte
                        ' pattern to the end of the run. A run that also contains "Microsoft Draw"
                        ' is flagged as an object, but no picture is extracted from it.
                        B3 = InStr(1, Temp, Chr(1) & Chr(0) & Chr(9) & Chr(0))
                        If B3 > 0 Then
                            If InStr(1, Temp, "Microsoft Draw") = 0 Then
                                wmfCounter = wmfCounter + 1
                                ReadString = Mid(Temp, B3, Len(Temp) - B3 + 1)
                                Mid(ReadString, 1, 1) = Chr(1)
                                ImageCounter = ImageCounter + 1
                                ReDim Preserve ImgFile(ImageCounter)
                                ImgFile(ImageCounter) = "bmp"
                                IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                                ' The metafile bytes are written out, loaded with Image.FromFile
                                ' and redrawn into a Bitmap a third of their size each way, e.g.
                                ' 300 by 150 becomes 100 by 50. The result is saved under the same
                                ' number with a .bmp extension, and the .wmf is deleted. img1 is
                                ' disposed before Kill because Image.FromFile holds the file open
                                ' until then.
                                Dim FileStart2 As New IO.BinaryWriter(IO.File.Open(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf", IO.FileMode.Create))
                                Buffer = WriEncoding.GetBytes(ReadString)
                                ' Len(ReadString) equals the byte count because WriEncoding maps
                                ' one byte to one character.
                                FileStart2.BaseStream.Write(Buffer, 0, Len(ReadString))
                                FileStart2.Close()
                                Dim img1 = Image.FromFile(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf")
                                Dim img2 As Image = New Bitmap(img1, New Size(img1.Width / 3, img1.Height / 3))
                                img1.Dispose()
                                img2.Save(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                                img2.Dispose()
                                Kill(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf")
                            End If
                        End If
                        F1 = 1
                    End If
                    If Left(Temp, 1) = Chr(228) Then
                        F1 = 1
                    End If
                    If Left(Temp, 1) = Chr(227) Then
                        F1 = 1
                    End If
                    ' A run naming pbrush or dib that contains "BM" is written unchanged from "BM"
                    ' to its end as the picture file. A dib run without "BM" is given a file
                    ' header of its own in the next branch.
                    If InStr(1, LCase(Temp), Chr(0) & "pbrush" & Chr(0)) > 0 Or InStr(1, LCase(Temp), Chr(0) & "dib" & Chr(0)) > 0 Then
                        B3 = InStr(1, Temp, "BM")
                        If B3 > 0 Then
                            bmpCounter = bmpCounter + 1
                            ReadString = Mid(Temp, B3, Len(Temp) - B3 + 1)
                            ImageCounter = ImageCounter + 1
                            ReDim Preserve ImgFile(ImageCounter)
                            ImgFile(ImageCounter) = "bmp"
                            IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                            Dim FileStart2 As New IO.BinaryWriter(IO.File.Open(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".bmp", IO.FileMode.Create))
                            Buffer = WriEncoding.GetBytes(ReadString)
                            FileStart2.BaseStream.Write(Buffer, 0, Len(ReadString))
                            FileStart2.Close()
                        ElseIf InStr(1, LCase(Temp), Chr(0) & "dib" & Chr(0)) > 0 Then
                            B3 = InStr(1, LCase(Temp), Chr(0) & "dib" & Chr(0))
                            dibCounter = dibCounter + 1
                            ' The bitmap data is taken to start 17 characters after the zero byte
                            ' in front of "dib". The 15th character of that data holds the colour
                            ' depth values listed in the note on the next line.
                            ReadString = Mid(Temp, B3 + 17, Len(Temp) - (B3 + 17) + 1)
                            TempI = Asc(Mid(ReadString, 15, 1)) '4 = 16 colors; 8 = 256 colors, 1 = 2 colors
                            If TempI = 4 Then
                                ' Each branch prepends "BM", eight zero bytes and a four-byte
                                ' value chosen by the colour depth, giving a 14-byte header. Only
                                ' that last value differs between the branches.
                                ReadString = "BM" + StrDup(8, Chr(0)) + "v" + StrDup(3, Chr(0)) & ReadString
                            ElseIf TempI = 8 Then
                                ReadString = "BM" + StrDup(8, Chr(0)) + "6" + Chr(4) + StrDup(2, Chr(0)) & ReadString
                            ElseIf TempI = 1 Then
                                ReadString = "BM" + StrDup(8, Chr(0)) + ">" + StrDup(3, Chr(0)) & ReadString
                            Else
                                'no colour table: the bits follow the 54 bytes of the headers
                                ReadString = "BM" + StrDup(8, Chr(0)) + "6" + StrDup(3, Chr(0)) & ReadString
                            End If

                            ImageCounter = ImageCounter + 1
                            ReDim Preserve ImgFile(ImageCounter)
                            ImgFile(ImageCounter) = "bmp"
                            IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                            Dim FileStart2 As New IO.BinaryWriter(IO.File.Open(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".bmp", IO.FileMode.Create))
                            Buffer = WriEncoding.GetBytes(ReadString)
                            FileStart2.BaseStream.Write(Buffer, 0, Len(ReadString))
                            FileStart2.Close()
                        End If
                        F1 = 1
                    End If
                    If InStr(1, LCase(Temp), "metafilepict") <> 0 Then
                        B3 = InStr(1, Temp, Chr(1) & Chr(0) & Chr(9) & Chr(0))
                        If B3 > 0 Then
                            wmfCounter = wmfCounter + 1
                            ReadString = Mid(Temp, B3, Len(Temp) - B3 + 1)
                            Mid(ReadString, 1, 1) = Chr(1)
                            ImageCounter = ImageCounter + 1
                            ReDim Preserve ImgFile(ImageCounter)
                            ImgFile(ImageCounter) = "bmp"
                            IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                            Dim FileStart2 As New IO.BinaryWriter(IO.File.Open(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf", IO.FileMode.Create))
                            Buffer = WriEncoding.GetBytes(ReadString)
                            FileStart2.BaseStream.Write(Buffer, 0, Len(ReadString))
                            FileStart2.Close()
                            Dim img1 = Image.FromFile(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf")
                            Dim img2 As Image = New Bitmap(img1, New Size(img1.Width / 3, img1.Height / 3))
                            img1.Dispose()
                            img2.Save(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                            img2.Dispose()
                            Kill(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(ImageCounter)) & ".wmf")
                        End If
                        F1 = 1
                    End If
                    ' A run holding this four-byte marker, or the name "bitmap" between zero
                    ' bytes, gets a picture number with an empty ImgFile entry. It is counted and
                    ' left as a blank placeholder but never pasted.
                    B3 = InStr(1, Temp, Chr(208) & Chr(207) & Chr(17) & Chr(224))
                    If B3 > 0 Then
                        OleCount = OleCount + 1
                        ImageCounter = ImageCounter + 1
                        ReDim Preserve ImgFile(ImageCounter)
                        ImgFile(ImageCounter) = ""
                        F1 = 1
                    End If
                    B3 = InStr(1, LCase(Temp), Chr(0) & "bitmap" & Chr(0))
                    If B3 > 0 Then
                        ddbCounter = ddbCounter + 1
                        ImageCounter = ImageCounter + 1
                        ReDim Preserve ImgFile(ImageCounter)
                        ImgFile(ImageCounter) = ""
                        F1 = 1
                    End If

                    ' LastCharPos becomes 1 when the run contains a tab and is copied into
                    ' ParHasTab for the sTab highlighting. The scan stops one character short of
                    ' the end, so the run's last character is never converted.
                    LastCharPos = 0
                    For CharIdx = 1 To Len(Temp) - 1
                        If Mid(Temp, CharIdx, 1) = Chr(9) Then
                            'Tab
                            If rTab = 1 Then
                                Mid(Temp, CharIdx, 1) = " "
                            End If
                            LastCharPos = 1
                            TabRefer = 1
                        End If
                        If Mid(Temp, CharIdx, 1) = Chr(12) Then
                            'Page End
                        End If
                        If Mid(Temp, CharIdx, 1) = Chr(13) Then
                            ' Carriage returns are replaced, not removed, so each run keeps one
                            ' character per file byte. The character offsets worked out from file
                            ' positions therefore still match the concatenated text.
                            Mid(Temp, CharIdx, 1) = " "
                        End If
                        If Mid(Temp, CharIdx, 1) = Chr(10) Then
                            'line end
                        End If
                    Next

                    'write to array
                    LinesCount = LinesCount + 1
                    ' Each paragraph-table entry becomes one element of these parallel arrays, all
                    ' indexed by LinesCount: the run's text, its file start and end offsets, and
                    ' flags set from its paragraph property.
                    ReDim Preserve TxtLines(LinesCount)
                    ReDim Preserve LineStart(LinesCount)
                    ReDim Preserve LineEnd(LinesCount)
                    ReDim Preserve Par(LinesCount)
                    ReDim Preserve indent(LinesCount)
                    ReDim Preserve LineCount(LinesCount)
                    ReDim Preserve findent(LinesCount)
                    ReDim Preserve sp(LinesCount)
                    TxtLines(LinesCount) = Temp
                    LineStart(LinesCount) = TempC
                    LineEnd(LinesCount) = C2
                    LineCount(LinesCount) = 0
                    ' An object run is shown as blank: its length minus one in spaces and a
                    ' closing line feed. It takes one line whose first character is where the
                    ' picture will be pasted.
                    If F1 = 1 Then
                        LineCount(LinesCount) = 1
                        TxtLines(LinesCount) = Space(Len(Temp) - 1) & Chr(10)
                        'only an object that got a picture number above has a position
                        If ObPosition Is Nothing OrElse UBound(ObPosition) < ImageCounter Then
                            ' TextOffset is where this run starts in the concatenated text, so the
                            ' picture's position is the first space of its placeholder.
                            ReDim Preserve ObPosition(ImageCounter)
                            ObPosition(ImageCounter) = TextOffset
                        End If
                    Else
                        ' A run that is not an object but starts with byte 227 or 136 is shown as
                        ' spaces of its full length, so its length and every later offset stay the
                        ' same.
                        TempL = Asc(Left(Temp, 1))
                        If TempL = 227 Or TempL = 136 Then
                            TxtLines(LinesCount) = Space(Len(Temp))
                        ElseIf TempL > 127 And TempL < 256 Then
                        End If
                    End If
                    ' Running sum of every run's length. It is the same total that the later
                    ' position searches rebuild by adding Len of each TxtLines element.
                    TextOffset = TextOffset + Len(Temp)
                    'Paragraph layout tag has start position, length
                    If C3 <> -1 Then
                        'paragraph property 
                        ' ============================================
                        fsWri2.BaseStream.Position = i + C3 + 4 - 1
                        ' C3 counts from the byte after the page's first Int32, hence i + 4 + C3
                        ' as a one-based position. The byte there is the property's length, and
                        ' that many bytes follow.
                        B1 = fsWri2.ReadByte()
                        Buffer = fsWri2.ReadBytes(B1)
                        Temp = WriEncoding.GetString(Buffer)
                        TempI = 0
                        If Asc(Left(Temp, 1)) = &H3D Then
                            If Len(Temp) > 2 Then
                                If Asc(Mid(Temp, 3, 1)) = &H1E And Asc(Mid(Temp, 11, 1)) = &HF0 Then
                                End If
                            End If
                        End If
                        If TempI = 0 Then
                            'standard paragraph property
                            RightIndent = 0
                            ' These values are reset for every entry, so a property too short to
                            ' reach a field leaves that field at 0 rather than at the previous
                            ' paragraph's value.
                            LeftIndent = 0
                            FirstIndent = 0
                            LineSpacing = 0
                            CellPos = -1
                            TabEntry = Nothing
                            For ReadPos = 1 To B1
                                CurByte = Asc(Mid(Temp, ReadPos))
                                ' Bits are read from the byte's binary text, most significant
                                ' first, so Mid(Temp1, 7, 2) holds the two lowest bits. They map
                                ' to HorizontalAlignment values: 00 Left (0), 01 Center (2), 10
                                ' Right (1), and 11 is shown as Left. Picture paragraphs are
                                ' always centred, and a picture stored as centred also has its
                                ' placeholder's line feed turned into a space.
                                If ReadPos = 2 Then
                                    Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                                    Temp2 = Mid(Temp1, 7, 2)
                                    If Temp2 = "00" Then
                                        Alignment = 0
                                    End If
                                    If Temp2 = "01" Then
                                        Alignment = 2
                                        If F1 = 1 Then Mid(TxtLines(LinesCount), Len(TxtLines(LinesCount)), 1) = " "
                                    End If
                                    If Temp2 = "10" Then
                                        Alignment = 1
                                    End If
                                    If Temp2 = "11" Then
                                        Alignment = 0
                                    End If
                                    If F1 = 1 Then Alignment = 2
                                ElseIf ReadPos = 5 Then
                                    ' A two-byte twips value becomes points by integer division by
                                    ' 20: 720 twips gives 36. A high byte above 127 is replaced by
                                    ' 0, which keeps the result between 0 and 1638.
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        If HiByte > 127 Then HiByte = 0
                                        'right indent
                                        RightIndent = (CurByte + 256 * HiByte) \ 20
                                        Par(LinesCount) = 1
                                    End If
                                ElseIf ReadPos = 7 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        ' The left indent's high byte is read only when the
                                        ' property is longer than 7 bytes, so a 7-byte property
                                        ' uses the low byte alone. A high byte above 63 counts as
                                        ' 0.
                                        If B1 > 7 Then
                                            HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        Else
                                            HiByte = 0
                                        End If
                                        If HiByte > 63 Then HiByte = 0
                                        'left indent
                                        LeftIndent = (CurByte + 256 * HiByte) \ 20
                                        indent(LinesCount) = 1
                                    End If
                                ElseIf ReadPos = 9 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        If HiByte > 127 Then HiByte = 0
                                        'first line indent
                                        FirstIndent = (CurByte + 256 * HiByte) \ 20
                                        ' The first-line indent is stored as a negative hanging
                                        ' indent for the layout step: 360 twips gives 18 and
                                        ' ParHang -18.
                                        findent(LinesCount) = 1
                                    End If
                                ElseIf ReadPos = 11 Then
                                    ' Line spacing is kept in raw twips, not divided by 20,
                                    ' because SelLineSpacing passes it straight to the control.
                                    ' Picture paragraphs keep 0.
                                    If CurByte > 0 And F1 = 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        If HiByte > 127 Then
                                            HiByte = 0
                                            Stop
                                        End If
                                        'line spacing
                                        LineSpacing = CurByte + 256 * HiByte
                                        sp(LinesCount) = 1
                                    End If
                                ElseIf ReadPos = 17 Then
                                    ' The lowest bit chooses header (0) or footer (1), and either
                                    ' of the next two bits marks the paragraph as running-head
                                    ' text. Such text has every character above code 31 replaced
                                    ' by a space, so headers and footers are blanked while line
                                    ' feeds and tabs keep their places. A byte of 6 is a header, 7
                                    ' a footer and 0 ordinary text.
                                    Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                                    If Mid(Temp1, 8, 1) = "0" Then
                                        If Mid(Temp1, 7, 1) = "1" Or Mid(Temp1, 6, 1) = "1" Then
                                            'Header Part
                                            RichString = TxtLines(LinesCount)
                                            For B3 = 1 To Len(RichString)
                                                If Asc(Mid(RichString, B3, 1)) > 31 Then
                                                    Mid(RichString, B3, 1) = " "
                                                End If
                                            Next
                                            TxtLines(LinesCount) = RichString
                                        End If
                                    End If
                                    If Mid(Temp1, 8, 1) = "1" Then
                                        If Mid(Temp1, 7, 1) = "1" Or Mid(Temp1, 6, 1) = "1" Then
                                            'Footer Part
                                            RichString = TxtLines(LinesCount)
                                            For B3 = 1 To Len(RichString)
                                                If Asc(Mid(RichString, B3, 1)) > 31 Then
                                                    Mid(RichString, B3, 1) = " "
                                                End If
                                            Next
                                            TxtLines(LinesCount) = RichString
                                        End If
                                    End If
                                ElseIf ReadPos > 22 Then
                                    'Tabstops
                                    If ReadPos Mod 4 = 3 Then
                                        ' Tab stops start after byte 22, one at every fourth byte
                                        ' from 23 (where ReadPos Mod 4 is 3). Each one's two-byte
                                        ' twips value becomes points, e.g. 1440 gives 72. CellPos
                                        ' counts them from 0 for SelectionTabs.
                                        CellPos = CellPos + 1
                                        CurByte = Asc(Mid(Temp, ReadPos, 1))
                                        HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        ReDim Preserve TabEntry(CellPos)
                                        TabEntry(CellPos) = (CurByte + 256 * HiByte) \ 20
                                    End If
                                End If
                            Next

                            'paragraph text find in richtextbox1
                            ReadPos = C2 - TempC
                            ' Works out where this run starts in the concatenated text by adding
                            ' the lengths of the earlier runs. The test can pass only for the
                            ' newest element, whose LineStart equals TempC, so the added offset is
                            ' 0. Earlier runs of 40 and 25 characters give TextPos 65.
                            TextPos = 0
                            For K1 = 0 To LinesCount
                                If TempC >= LineStart(K1) And TempC <= LineEnd(K1) And K1 = LinesCount Then
                                    TextPos = TextPos + (TempC - LineStart(K1))
                                    ' Only a property longer than one byte produces a layout
                                    ' record. The Par arrays are one-based, indexed by
                                    ' LineCounter, and all of them grow together.
                                    If B1 > 1 Then
                                        LineCounter += 1
                                        ReDim Preserve ParStart(LineCounter)
                                        ReDim Preserve ParLength(LineCounter)
                                        ReDim Preserve ParAlign(LineCounter)
                                        ReDim Preserve ParRightIndent(LineCounter)
                                        ReDim Preserve ParLeftIndent(LineCounter)
                                        ReDim Preserve ParTabs(LineCounter)
                                        ReDim Preserve ParHang(LineCounter)
                                        ReDim Preserve ParSpacing(LineCounter)
                                        ReDim Preserve ParHasTab(LineCounter)
                                        ParStart(LineCounter) = TextPos
                                        ParLength(LineCounter) = ReadPos
                                        ParAlign(LineCounter) = Alignment
                                        ParRightIndent(LineCounter) = RightIndent
                                        ParLeftIndent(LineCounter) = LeftIndent
                                        ParTabs(LineCounter) = TabEntry
                                        ParHang(LineCounter) = -FirstIndent
                                        ParSpacing(LineCounter) = LineSpacing
                                        ParHasTab(LineCounter) = LastCharPos
                                        Exit For
                                    End If
                                End If
                                TextPos = TextPos + Len(TxtLines(K1))
                            Next
                        End If
                    Else
                        'text find in richtextbox1
                        ReadPos = C2 - TempC
                        ' A paragraph with no property of its own (offset -1) still gets a record:
                        ' Left alignment, no indents, no tab stops and no line spacing. The layout
                        ' step then gives it only the page margins.
                        TextPos = 0
                        For K1 = 0 To LinesCount
                            If TempC >= LineStart(K1) And TempC <= LineEnd(K1) And K1 = LinesCount Then
                                TextPos = TextPos + (TempC - LineStart(K1))
                                LineCounter += 1
                                ReDim Preserve ParStart(LineCounter)
                                ReDim Preserve ParLength(LineCounter)
                                ReDim Preserve ParAlign(LineCounter)
                                ReDim Preserve ParRightIndent(LineCounter)
                                ReDim Preserve ParLeftIndent(LineCounter)
                                ReDim Preserve ParTabs(LineCounter)
                                ReDim Preserve ParHang(LineCounter)
                                ReDim Preserve ParSpacing(LineCounter)
                                ReDim Preserve ParHasTab(LineCounter)
                                ParStart(LineCounter) = TextPos
                                ParLength(LineCounter) = ReadPos
                                ParAlign(LineCounter) = 0
                                ParRightIndent(LineCounter) = 0
                                ParLeftIndent(LineCounter) = 0
                                ParTabs(LineCounter) = Nothing
                                ParHang(LineCounter) = 0
                                ParSpacing(LineCounter) = 0
                                ParHasTab(LineCounter) = LastCharPos
                                Exit For
                            End If
                            TextPos = TextPos + Len(TxtLines(K1))
                        Next
                    End If
                    ' TempC moves to this run's end, which is where the next entry's run begins.
                    TempC = C2
                Next
                ' Compares against the header's end-of-text value. Once a page's last run ends
                ' past it, no more pages are read; otherwise the next 128-byte page is taken.
                If C2 > GetWRI.fcMac + 128 Then
                    Exit Do
                End If
                i = i + 128
            Loop
        End If

        'Creating Textfile
        For j = 0 To LinesCount
            ' Concatenating the runs in order gives the text that every recorded position refers
            ' to. Trimming to fcMac drops anything past the end of text.
            TextRTB = TextRTB & TxtLines(j)
        Next
        TextRTB = Left(TextRTB, GetWRI.fcMac)
        Form1.RichTextBox1.Text = TextRTB
        Form1.RichTextBox1.SelectionStart = 0
        Form1.RichTextBox1.SelectionLength = GetWRI.fcMac
        ' The margins are applied to the whole text first. Each paragraph record below then
        ' overrides its own range with margin plus indent.
        Form1.RichTextBox1.SelectionIndent = LeftMargin
        Form1.RichTextBox1.SelectionRightIndent = RightMargin
        Form1.RichTextBox1.SelectionHangingIndent = 0
        Form1.RichTextBox1.SelectionAlignment = HorizontalAlignment.Left

        ' With left margin 90, left indent 36 and first-line indent 18 (ParHang -18),
        ' SelectionIndent becomes 36 + 90 + 18 = 144 and the hanging indent -18. The first line
        ' then starts at 144 and the later lines at 126.
        For j = 1 To LineCounter
            Form1.RichTextBox1.SelectionStart = ParStart(j)
            Form1.RichTextBox1.SelectionLength = ParLength(j)
            ' ParAlign already holds HorizontalAlignment numbers, so the cast needs no mapping.
            Form1.RichTextBox1.SelectionAlignment = CType(ParAlign(j), HorizontalAlignment)
            Form1.RichTextBox1.SelectionRightIndent = ParRightIndent(j) + RightMargin
            Form1.RichTextBox1.SelectionIndent = ParLeftIndent(j) + LeftMargin - ParHang(j)
            Form1.RichTextBox1.SelectionTabs = ParTabs(j)
            Form1.RichTextBox1.SelectionHangingIndent = ParHang(j)
            ' Passes rule 3 and the raw twips value read from the property. SelLineSpacing acts on
            ' the selection just set.
            If ParSpacing(j) > 0 Then SelLineSpacing(Form1.RichTextBox1, 3, ParSpacing(j))
            If sTab = 1 And ParHasTab(j) > 0 Then Form1.RichTextBox1.SelectionBackColor = Color.Red
        Next

        'image part
        If ImageCounter > 0 Then
            ' Pictures are pasted only after the text and layout are in place, because pasting
            ' works on a selection at the placeholder offsets. Only entries marked "bmp" have
            ' files. For each one, a single placeholder character is selected and replaced by
            ' pasting the image through the clipboard.
            For B3 = 1 To ImageCounter
                If ImgFile(B3) = "bmp" Then
                    ' ObPosition holds the start of the picture's placeholder line, recorded while
                    ' the runs were read.
                    Form1.RichTextBox1.SelectionStart = ObPosition(B3)
                    Form1.RichTextBox1.SelectionLength = 1
                    ' The clipboard's current contents are kept and put back after the paste. A
                    ' failure to restore them is ignored, so the remaining pictures are still
                    ' pasted.
                    Clip1 = Clipboard.GetDataObject()
                    img = Image.FromFile(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(B3)) & "." & ImgFile(B3))
                    Clipboard.SetImage(img)
                    Form1.RichTextBox1.Paste()
                    Try
                        Clipboard.SetDataObject(Clip1)
                    Catch ex As Exception
                    End Try
                    ' Disposed before Kill because Image.FromFile holds the file open until the
                    ' image is disposed.
                    img.Dispose()
                    Kill(Application.StartupPath & "\write\" & FileStart.Name & "." & LTrim(Str(B3)) & "." & ImgFile(B3))
                End If
            Next
        End If

        ' A character table that falls on the paragraph table's page is treated as absent.
        If CharTable = ParaTable Then CharTable = -1
        If CharTable > -1 Then
            ' ObPosLast is the start of the table that follows the character table in the sorted
            ' list. The page loop below ends when it reaches that offset.
            For j = 1 To 8
                If TableTag(j) = "pnchar" Then
                    ObPosLast = TablePos(j + 1)
                    Exit For
                End If
            Next
            ' READ  C H AR     P R O P E R T Y
            ' ----------------------------------
            i = CharTable + 1
            Do
                fsWri.BaseStream.Position = i + 127 - 1
                TempB = fsWri.ReadByte()
                fsWri.BaseStream.Position = i - 1
                TempC = fsWri.ReadInt32()
                For j = 1 To TempB
                    C2 = fsWri.ReadInt32()
                    C3 = fsWri.ReadInt16()
                    ' An entry with offset -1 uses default character properties: regular style and
                    ' the document's first font at 12 points.
                    If C3 = -1 Then
                        'find text in richtextbox1
                        ReadPos = C2 - TempC
                        TextPos = 0
                        For K1 = 0 To LinesCount
                            ' Unlike the paragraph search, this one matches any run whose file
                            ' range holds TempC, with the end excluded, and adds TempC's distance
                            ' into that run. A character run that starts partway through a
                            ' paragraph therefore maps to its exact character: runs of 40 and 25
                            ' characters and TempC 10 bytes into the third give TextPos 75.
                            If TempC >= LineStart(K1) And TempC < LineEnd(K1) Then
                                TextPos = TextPos + (TempC - LineStart(K1))
                                If B1 > -10 Then
                                    ObFound = 0
                                    For B3 = 1 To ImageCounter
                                        ' When the run begins at a picture's position, the
                                        ' selection is left where the previous step put it, so the
                                        ' picture's character is not reselected for the text
                                        ' settings.
                                        If ObPosition(B3) = TextPos Then
                                            ObFound = 1
                                            Exit For
                                        End If
                                    Next
                                    'normal text part
                                    If ObFound = 0 Then
                                        Form1.RichTextBox1.SelectionStart = TextPos
                                        Form1.RichTextBox1.SelectionLength = ReadPos
                                    End If

                                    StyleVal = 0
                                    ' Underline still holds the value from the most recent entry
                                    ' with its own properties, so the trimming can run for a
                                    ' default run. The forward scan moves the selection start to
                                    ' the first character that is not CR, LF, tab or space, and
                                    ' the backward scan ends it at the last such character. For
                                    ' TextPos 10, ReadPos 6 and the text " ab   ", the selection
                                    ' becomes start 11, length 2.
                                    If Underline = 1 Then
                                        StyleVal = StyleVal + 4
                                        X4 = TextPos
                                        For B3 = TextPos + 1 To TextPos + ReadPos
                                            CharCode = Asc(Mid(TextRTB, B3, 1))
                                            If CharCode <> 13 And CharCode <> 10 And CharCode <> 9 And CharCode <> 32 Then
                                                If B3 > TextPos + 1 Then
                                                    X4 = TextPos + (B3 - (TextPos + 1))
                                                    Form1.RichTextBox1.SelectionStart = TextPos + (B3 - (TextPos + 1))
                                                    Form1.RichTextBox1.SelectionLength = ReadPos - (B3 - (TextPos + 1))
                                                End If
                                                Exit For
                                            End If
                                            If B3 = TextPos + ReadPos Then
                                                If B3 > TextPos + 1 Then
                                                    X4 = TextPos + (B3 - (TextPos + 1))
                                                    Form1.RichTextBox1.SelectionStart = TextPos + (B3 - (TextPos + 1))
                                                    Form1.RichTextBox1.SelectionLength = ReadPos - (B3 - (TextPos + 1))
                                                End If
                                            End If
                                        Next
                                        For B3 = TextPos + ReadPos To X4 + 1 Step -1
                                            CharCode = Asc(Mid(TextRTB, B3, 1))
                                            If CharCode <> 13 And CharCode <> 10 And CharCode <> 9 And CharCode <> 32 Then
                                                If B3 < TextPos + ReadPos Then
                                                    Form1.RichTextBox1.SelectionStart = X4
                                                    Form1.RichTextBox1.SelectionLength = ReadPos - (X4 + ReadPos - B3)
                                                End If
                                                Exit For
                                            End If
                                            If B3 = X4 + 1 Then
                                                If B3 < TextPos + ReadPos Then
                                                    Form1.RichTextBox1.SelectionStart = X4
                                                    Form1.RichTextBox1.SelectionLength = ReadPos - (X4 + ReadPos - B3)
                                                End If
                                            End If
                                        Next

                                    End If
                                    ' StyleVal is reset here, so a default run always ends up
                                    ' Regular, whatever the trimming step counted.
                                    StyleVal = 0
                                    NewFont = New Font(Form1.RichTextBox1.SelectionFont, CType(StyleVal, FontStyle))
                                    Form1.RichTextBox1.SelectionFont = NewFont
                                    'Replace fontname
                                    FontIndex = 0
                                    If FontIndex > 0 Then
                                        NewFont = New Font(FontString(FontIndex + 1), Form1.RichTextBox1.SelectionFont.Size, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If
                                End If
                                ' FontIndex was forced to 0 above, so every default run takes
                                ' DefaultFont at 12 points and keeps the style just set.
                                If B1 > -10 Then
                                    'standard font and size
                                    FontSize = 12
                                    If FontIndex = 0 Then
                                        NewFont = New Font(DefaultFont, FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                    Else
                                        NewFont = New Font(FontString(FontIndex + 1), FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If

                                End If
                                Exit For
                            End If
                            TextPos = TextPos + Len(TxtLines(K1))
                        Next
                        TempC = C2
                    Else
                        'Fonts & attributes
                        fsWri2.BaseStream.Position = i + C3 + 4 - 1
                        ' Character properties use the same layout as paragraph properties: a
                        ' length byte at page position i + 4 + C3, then that many bytes. The
                        ' attributes are reset first, so a short property leaves the missing ones
                        ' off. FontSize is not reset and is used only when the property is longer
                        ' than 2 bytes.
                        B1 = fsWri2.ReadByte()
                        Buffer = fsWri2.ReadBytes(B1)
                        Temp = WriEncoding.GetString(Buffer)
                        Bold = 0
                        Italic = 0
                        Underline = 0
                        SuperOffset = 0
                        FontIndex = 0
                        For ReadPos = 1 To B1
                            CurByte = Asc(Mid(Temp, ReadPos))
                            If ReadPos = 2 Then
                                'Reading Font
                                Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                                ' In the second byte, bit 0 is bold, bit 1 italic and the upper
                                ' six bits the font index. A byte of 9 (00001001) gives bold, not
                                ' italic, index 2, which names FontString(3) because the font
                                ' arrays start at 1.
                                Bold = CShort(Val(Right(Temp1, 1)))
                                Italic = CShort(Val(Mid(Temp1, 7, 1)))
                                FontIndex = CShort(Convert.ToInt32(Left(Temp1, 6), 2))
                            ElseIf ReadPos = 3 Then
                                ' Sizes are stored in half points, so 24 gives 12. CShort rounds
                                ' halves to even, so 21 gives 10.
                                FontSize = CShort(CurByte / 2)
                            ElseIf ReadPos = 4 Then
                                Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                                Underline = CShort(Val(Right(Temp1, 1)))
                            ElseIf ReadPos = 5 Then
                            ElseIf ReadPos = 6 Then
                                'superscript / subscript
                                SuperOffset = CurByte
                                ' A byte above 127 is a negative offset: 250 gives -(256 - 250) =
                                ' -6, which lowers the text in the control, while 6 would raise
                                ' it.
                                If CurByte > 127 Then SuperOffset = -(256 - CurByte)
                            End If
                        Next
                        'Reading of text
                        ReadPos = C2 - TempC
                        TextPos = 0
                        For K1 = 0 To LinesCount
                            If TempC >= LineStart(K1) And TempC < LineEnd(K1) Then
                                TextPos = TextPos + (TempC - LineStart(K1))
                                ' Style and font face are applied only when the property is longer
                                ' than one byte, and the size only when it is longer than two.
                                If B1 > 1 Then
                                    ObFound = 0
                                    For B3 = 1 To ImageCounter
                                        If ObPosition(B3) = TextPos Then
                                            ObFound = 1
                                            Exit For
                                        End If
                                    Next
                                    If ObFound = 0 Then
                                        Form1.RichTextBox1.SelectionStart = TextPos
                                        Form1.RichTextBox1.SelectionLength = ReadPos
                                    End If

                                    StyleVal = 0
                                    ' StyleVal adds FontStyle flags: Bold 1, Italic 2, Underline
                                    ' 4. Bold underlined text gives 5.
                                    If Bold = 1 Then StyleVal = StyleVal + 1
                                    If Italic = 1 Then StyleVal = StyleVal + 2
                                    ' The offset is set only when it is not zero, so other
                                    ' selections keep the control's default.
                                    If SuperOffset <> 0 Then Form1.RichTextBox1.SelectionCharOffset = SuperOffset
                                    If Underline = 1 Then
                                        'underline without leading and trailing white space
                                        TrimStart = TextPos
                                        ' Narrows the selection to the run without leading and
                                        ' trailing CR, LF, tab, space or form feed, so the
                                        ' underline does not stretch across blank space. For
                                        ' TextPos 20, ReadPos 8 and the run "  word  ", the
                                        ' selection becomes start 22, length 4. A run of nothing
                                        ' but white space ends with length 0.
                                        TrimLength = ReadPos
                                        StyleVal = StyleVal + 4
                                        SelBegin = TextPos
                                        TrimText = Mid(TextRTB, TrimStart + 1, TrimLength)
                                        Do While Len(TrimText) > 0
                                            TrimChar = Asc(Mid(TrimText, 1, 1))
                                            If TrimChar <> 13 And TrimChar <> 10 And TrimChar <> 9 And TrimChar <> 32 And TrimChar <> 12 Then
                                                Exit Do
                                            End If
                                            TrimStart = TrimStart + 1
                                            TrimLength = TrimLength - 1
                                            TrimText = Right(TrimText, Len(TrimText) - 1)
                                        Loop
                                        For B3 = Len(TrimText) To 1 Step -1
                                            TrimChar = Asc(Mid(TrimText, B3, 1))
                                            If TrimChar <> 13 And TrimChar <> 10 And TrimChar <> 9 And TrimChar <> 32 And TrimChar <> 12 Then
                                                Exit For
                                            End If
                                            TrimLength = TrimLength - 1
                                        Next
                                        Form1.RichTextBox1.SelectionStart = TrimStart
                                        Form1.RichTextBox1.SelectionLength = TrimLength
                                    End If
                                    NewFont = New Font(Form1.RichTextBox1.SelectionFont, CType(StyleVal, FontStyle))
                                    Form1.RichTextBox1.SelectionFont = NewFont
                                    ' A non-zero index swaps in the document font of that number,
                                    ' keeping the size and style just applied. The font is marked
                                    ' as used with "*" for the status line.
                                    If FontIndex > 0 Then
                                        NewFont = New Font(FontString(FontIndex + 1), Form1.RichTextBox1.SelectionFont.Size, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If
                                End If
                                ' The property's size is applied together with the face chosen by
                                ' the index; index 0 means the first font.
                                If B1 > 2 Then
                                    If FontIndex = 0 Then
                                        NewFont = New Font(DefaultFont, FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                    Else
                                        NewFont = New Font(FontString(FontIndex + 1), FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                        Form1.RichTextBox1.SelectionFont = NewFont
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If
                                End If
                                Exit For
                            End If
                            TextPos = TextPos + Len(TxtLines(K1))
                        Next
                        TempC = C2
                    End If
                Next
                i = i + 128
                ' Only an exact match with ObPosLast ends the loop, so the pages are read one by
                ' one until the next table's start is reached.
                If i - 1 = ObPosLast Then
                    Exit Do
                End If
            Loop
        End If

        fsWri2.Close()
        fsWri.Close()
        ' The selection is collapsed to the start and the view scrolled there before redrawing is
        ' allowed again.
        Form1.RichTextBox1.SelectionStart = 0
        Form1.RichTextBox1.SelectionLength = 0
        Form1.RichTextBox1.ScrollToCaret()
        Form1.RichTextBox1.Refresh()

        LockWindowUpdate(0)

        'Setting Status
        TextRTB = ""
        ' BE31 files are reported without objects. The other accepted identifier reports how many
        ' picture numbers were handed out, which includes objects that were counted but not
        ' pasted.
        If Hex(GetWRI.wIdent) = "BE31" Then
            TextRTB = "Write for Windows Document without OLE objects"
        Else
            TextRTB = "Write for Windows Document with " & ImageCounter.ToString() & " OLE object(s)"
        End If
        ' Lists the fonts whose FontString2 ends in "-" or "-*", with the marker stripped.
        ' "Roman-" and "Roman-*" both show as Roman, while a missing first font marked "Roman*-"
        ' shows as "Roman*". The trailing ", " is removed after the loop.
        If FontsNum > 0 Then
            i = 0
            Dim MissingFonts As String = ""
            For j = 1 To FontsNum
                If Right(FontString2(j), 1) = "-" Or Right(FontString2(j), 2) = "-*" Then
                    If i = 0 Then
                        TextRTB = TextRTB & ";   Missing Fonts:  "
                        i = 1
                    End If
                    Dim MissingName As String = FontString2(j)
                    If Right(FontString2(j), 1) = "-" Then MissingName = Left(FontString2(j), Len(FontString2(j)) - 1)
                    If Right(FontString2(j), 2) = "-*" Then MissingName = Left(FontString2(j), Len(FontString2(j)) - 2)
                    MissingFonts = MissingFonts & MissingName & ", "
                End If
            Next
            If MissingFonts <> "" Then MissingFonts = Left(MissingFonts, Len(MissingFonts) - 2)
            TextRTB = TextRTB & MissingFonts
        End If
        ' A status text longer than 175 characters is cut to 175 and followed by " ...".
        If Len(TextRTB) > 175 Then TextRTB = Left(TextRTB, 175) & " ..."
        Form1.ToolStripStatusLabel1.Text = TextRTB
        ' Directory.Delete without the recursive flag removes only an empty folder, so this relies
        ' on every staged picture file having been deleted above.
        If IO.Directory.Exists(Application.StartupPath & "\write") Then IO.Directory.Delete(Application.StartupPath & "\write")
    End Sub

#End Region
    ''' <summary>
    ''' Returns a plain-text report of the file's structure. It starts with a summary of object
    ''' kinds and fonts, followed by the header offsets and a field-by-field dump of the page table,
    ''' section property, section table, paragraph table and character table. Parsing follows
    ''' viewWRI, but the runs are read only to be printed and no picture files are written. An
    ''' unknown identifier returns an empty string; otherwise the status label is set as well.
    ''' </summary>
    Function getWRIHeader(File1 As String)

        Dim nethead As String
        Dim Temp2, EndString, TheWord As String
        Dim Buffer() As Byte
        Dim FootnoteTable, SectionProperty, SectionTable, PageTable, FontTable, DocumentSize, CharTable, ParaTable As Integer
        Dim Fonts() As FFNTB
        Dim FontString() As String
        Dim FontString2() As String
        Dim FontsNum As Short
        Dim i, j, TempC As Integer
        Dim C2 As Integer
        Dim TempB As Byte
        Dim C3 As Short
        Dim ReadPos As Integer
        Dim CurByte, HiByte As Byte
        Dim K1, TextPos, ObPosLast, CharIdx As Integer
        Dim Temp, Temp1, Temp3 As String
        Dim EndString2 As String = ""
        Dim TxtLines() As String = Nothing
        Dim LineStart() As Integer = Nothing
        Dim LineEnd() As Integer = Nothing
        Dim LinesCount As Integer
        Dim B1 As Byte
        Dim SectionCount, SectionValue As Short
        Dim Bold, Italic, Underline As Short
        Dim Superscript, Alignment As Short
        Dim FontIndex, FontSize, TempI As Short
        Dim TableTag() As String = New String(8) {}
        Dim TablePos() As Integer = New Integer(8) {}
        Dim Par() As Integer = Nothing
        Dim indent() As Integer = Nothing
        Dim findent() As Integer = Nothing
        Dim B3 As Integer
        Dim ReadString As String
        Dim ImageCount As Short
        Dim DefaultFont As String
        Dim bmpCount, dibCount, wmfCount, ssCount, ddbCount As Integer
        Dim FoundInList As Boolean
        Dim TwipValue As Long
        Dim LeftIndent, RightIndent, PageBeside As Integer
        Dim FontExists As Boolean
        Dim F1, ObjType, StrLen, StrIdx, CheckByte, BorderType As Integer
        Dim StyleVal As Integer
        ' As in viewWRI, fsWri walks the table entries while fsWri2 seeks to the text and property
        ' bytes they point at.
        Dim fsWri As IO.BinaryReader = New IO.BinaryReader(IO.File.Open(File1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))
        Dim fsWri2 As IO.BinaryReader = New IO.BinaryReader(IO.File.Open(File1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))

        ImageCount = 0
        nethead = ""
        LinesCount = -1
        'Open file
        GetWRI.wIdent = fsWri.ReadInt16() '2            Header Identifier
        GetWRI.dty = fsWri.ReadInt16() '4               type 0 = regular
        GetWRI.wTool = fsWri.ReadInt16() '6
        GetWRI.reserved1 = fsWri.ReadInt16() '8         '* Unused
        GetWRI.reserved2 = fsWri.ReadInt16() '10        '* Unused
        GetWRI.reserved3 = fsWri.ReadInt16() '12        '* Unused
        GetWRI.reserved4 = fsWri.ReadInt16() '14        '* Unused
        GetWRI.fcMac = fsWri.ReadInt32() '18            end of text
        GetWRI.pnPara = fsWri.ReadInt16() '20           page of the paragraph table

        ' Same identifier test as viewWRI; an unrecognised file gives an empty report.
        If Hex(GetWRI.wIdent) <> "BE31" And Hex(GetWRI.wIdent) <> "BE32" Then
            fsWri.BaseStream.Close()
            fsWri2.BaseStream.Close()
            getWRIHeader = ""
            Exit Function
        End If

        GetWRI.fcMac = GetWRI.fcMac - 128
        ParaTable = GetWRI.pnPara * 128
        j = fsWri.ReadInt16()
        FootnoteTable = j * 128                          'footnote table (not typical for Write)
        j = fsWri.ReadInt16()
        SectionProperty = j * 128                          'section property
        j = fsWri.ReadInt16()
        SectionTable = j * 128                          'section table
        j = fsWri.ReadInt16()
        PageTable = j * 128                          'page table
        j = fsWri.ReadInt16()
        FontTable = j * 128                          'font table
        Buffer = fsWri.ReadBytes(66)
        j = fsWri.ReadInt16()
        DocumentSize = j * 128                          'document size in pages
        If ParaTable = FootnoteTable Then ParaTable = -1
        If FootnoteTable = SectionProperty Then FootnoteTable = -1
        If SectionProperty = SectionTable Then SectionProperty = -1
        If SectionTable = PageTable Then SectionTable = -1
        If PageTable = FontTable Then PageTable = -1
        If FontTable = DocumentSize Then FontTable = -1
        'Determine start of the character table
        CharTable = CInt((GetWRI.fcMac + 128 + 127) / 128)
        CharTable = CharTable * 128                         'convert to start of a 128 byte record
        fsWri.BaseStream.Position = CharTable + 1 - 1
        TempB = fsWri.ReadByte()                'read the first byte of the record
        If CharTable = ParaTable Or TempB <> &H80 Then
            CharTable = CharTable - 128                       'remove empty last record
        End If
        'File Header ready
        'Font Table
        fsWri.BaseStream.Position = FontTable + 1 - 1
        FontsNum = fsWri.ReadInt16()            'number of font names in the font table

        ' Each table is shown as its byte offset in decimal and hex, or -1 when empty. Pages
        ' divides the last page's offset back by 128.
        nethead = nethead + "Identifier           : " + Hex(GetWRI.wIdent) + vbCrLf
        nethead = nethead + "Document Type        : " + GetWRI.dty.ToString() + " (0 = Document)" + vbCrLf
        nethead = nethead + "WTool                : " + Hex(GetWRI.wTool) + vbCrLf
        nethead = nethead + "Text Length          : " + GetWRI.fcMac.ToString() + " bytes" + vbCrLf
        nethead = nethead + "Paragraph Table      : " + ParaTable.ToString() + " - &H" + Hex(ParaTable) + vbCrLf
        If FootnoteTable > -1 Then
            nethead = nethead + "Footnote             : " + FootnoteTable.ToString() + " - &H" + Hex(FootnoteTable) + vbCrLf
        Else
            nethead = nethead + "Footnote Table       : " + FootnoteTable.ToString() + vbCrLf
        End If
        If SectionProperty > -1 Then
            nethead = nethead + "Section Property     : " + SectionProperty.ToString() + " - &H" + Hex(SectionProperty) + vbCrLf
        Else
            nethead = nethead + "Section Property     : " + SectionProperty.ToString() + vbCrLf
        End If
        If SectionTable > -1 Then
            nethead = nethead + "Section Table        : " + SectionTable.ToString() + " - &H" + Hex(SectionTable) + vbCrLf
        Else
            nethead = nethead + "Section Table        : " + SectionTable.ToString() + vbCrLf
        End If
        If PageTable > -1 Then
            nethead = nethead + "Page Table           : " + PageTable.ToString() + " - &H" + Hex(PageTable) + vbCrLf
        Else
            nethead = nethead + "Page Table           : " + PageTable.ToString() + vbCrLf
        End If
        If FontTable > -1 Then
            nethead = nethead + "Font Face Name Table : " + FontTable.ToString() + " - &H" + Hex(FontTable) + vbCrLf
        Else
            nethead = nethead + "Font Face Name Table : " + FontTable.ToString() + vbCrLf
        End If
        nethead = nethead + "Pages                : " + (DocumentSize \ 128).ToString() + vbCrLf
        nethead = nethead + "Character Table      : " + CharTable.ToString() + " - &H" + Hex(CharTable) + vbCrLf
        nethead = nethead + "Fonts                : " + FontsNum.ToString() + vbCrLf
        ' Fonts are resolved exactly as in viewWRI, so FontString2 gets the same "/substitute",
        ' "*" and "-" markers, which the summary prints at the end.
        ReDim Fonts(FontsNum), FontString(FontsNum), FontString2(FontsNum)
        For j = 1 To FontsNum
            Fonts(j).Length = fsWri.ReadInt16() 'size
            Fonts(j).Family = fsWri.ReadByte()
            If Fonts(j).Length <> -1 Then
                Buffer = fsWri.ReadBytes(Fonts(j).Length - 1)
                Temp = WriEncoding.GetString(Buffer)
                ' R E A D  F O N T N A M E
                FontString(j) = Left(Temp, Len(Temp) - 1)
                FontString2(j) = FontString(j)
                Do
                    FontExists = IsFontInstalled(FontString(j))
                    If Not FontExists Then
                        FoundInList = False
                        For i = 0 To fontList.GetUpperBound(1)
                            If (fontList(0, i) = FontString(j)) Then
                                FontString(j) = fontList(1, i)
                                FontString2(j) = FontString2(j) & "/" & FontString(j)
                                FoundInList = True
                                Exit For
                            End If
                        Next i
                        If Not FoundInList Then Exit Do
                    Else
                        Exit Do
                    End If
                Loop
                If j = 1 Then FontString2(j) = FontString2(j) & "*"
                If Not FontExists Then FontString2(j) = FontString2(j) & "-"
            Else
                'Missing fonts are -1; no other information
                fsWri.BaseStream.Position = FontTable + 128 - 1
                TempB = fsWri.ReadByte()
            End If
        Next
        DefaultFont = FontString(1)

        'sort the table positions
        TableTag(1) = "pnpara"
        TableTag(2) = "pnfntb"
        TableTag(3) = "pnsep"
        TableTag(4) = "pnsetb"
        TableTag(5) = "pnpgtb"
        TableTag(6) = "pnffntb"
        TableTag(7) = "pnmac"
        TableTag(8) = "pnchar"
        TablePos(1) = ParaTable
        TablePos(2) = FootnoteTable
        TablePos(3) = SectionProperty
        TablePos(4) = SectionTable
        TablePos(5) = PageTable
        TablePos(6) = FontTable
        TablePos(7) = DocumentSize
        TablePos(8) = CharTable
        For i = 1 To 8
            For j = 1 To 8
                If TablePos(i) < TablePos(j) Then
                    TempC = TablePos(i)
                    TablePos(i) = TablePos(j)
                    TablePos(j) = TempC
                    Temp = TableTag(i)
                    TableTag(i) = TableTag(j)
                    TableTag(j) = Temp
                End If
            Next
        Next
        ' SEEK /GET document properties
        ' ============================================
        If PageTable > -1 Then
            ' PAGE TABLE PART
            ' ============================================
            nethead = nethead & vbCrLf & vbCrLf & "Page Table" & vbCrLf
            ' The page table starts with an Int16 count and a second Int16 shown as unknown.
            ' Six-byte descriptors follow, each an Int16 page number and the Int32 offset of that
            ' page's first character.
            nethead = nethead & "----------"
            i = PageTable + 1
            fsWri.BaseStream.Position = i - 1
            j = fsWri.ReadInt16()
            nethead = nethead & vbCrLf & "Descriptors : " + j.ToString()
            TempC = fsWri.ReadInt16()
            nethead = nethead & vbCrLf & "unknown     : " + TempC.ToString() + vbCrLf

            ' i is reused as the descriptor counter; the table's position is no longer needed
            ' after the seek.
            For i = 1 To j
                nethead = nethead & vbCrLf & "   PGD             : " + i.ToString() + vbCrLf
                TempC = fsWri.ReadInt16()
                nethead = nethead & "   Page Number     : " + TempC.ToString() + vbCrLf
                TempC = fsWri.ReadInt32()
                nethead = nethead & "   First Character : " + TempC.ToString() + vbCrLf
            Next
        End If

        If SectionProperty > -1 Then
            ' SECTION PROPERTY PART
            ' ============================================
            nethead = nethead & vbCrLf & vbCrLf & "Section Property" & vbCrLf
            nethead = nethead & "----------------"

            i = SectionProperty + 1
            fsWri.BaseStream.Position = i - 1
            B1 = fsWri.ReadByte()
            nethead = nethead & vbCrLf & "Bytes              : " + B1.ToString() + vbCrLf
            Buffer = fsWri.ReadBytes(B1)
            Temp = WriEncoding.GetString(Buffer)
            ' ReadPos pairs form little-endian twips fields, each shown raw and divided by 20 into
            ' points, e.g. Page Height 15840 - 792. PageBeside and LeftIndent are set at the
            ' earlier fields because the right margin printed with the text width is computed from
            ' both.
            For ReadPos = 1 To B1
                CurByte = Asc(Mid(Temp, ReadPos))
                Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                If ReadPos = 1 Then
                    If Right(Temp1, 1) = "1" Then
                        nethead = nethead & "              Section Styled   : yes" & vbCrLf
                    End If
                    If CurByte > 0 Then
                        nethead = nethead & "              Style Code       : " & Convert.ToInt32(Left(Temp1, 7), 2).ToString() & vbCrLf
                    End If
                    ' Stop suspends execution, as at a breakpoint, when a byte holds a value
                    ' outside those listed. The checks throughout the report work this way.
                    If CurByte > 0 And CurByte <> 210 Then Stop
                ElseIf ReadPos = 2 Then
                    Temp2 = ""
                    ' Mid(Temp1, 6, 3) holds the three lowest bits, and 010 (a byte of 2) is shown
                    ' as a new page. The top two bits 01 (a byte of 64) are shown as line
                    ' numbering restarting.
                    If Mid(Temp1, 6, 3) = "010" Then
                        Temp2 = "New page"
                    End If
                    If Temp2 <> "" Then
                        nethead = nethead & "Page Break         : " & Temp2 & vbCrLf
                    End If
                    Temp2 = ""
                    If Mid(Temp1, 1, 2) = "01" Then
                        Temp2 = "Start line 1 only this section"
                    End If
                    If Temp2 <> "" Then
                        nethead = nethead & "Line No. Restart   : " & Temp2 & vbCrLf
                    End If
                    If CurByte <> 0 And CurByte <> 2 And CurByte <> 64 Then Stop
                ElseIf ReadPos = 3 Then
                    nethead = nethead + "Page Height        : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 5 Then
                    nethead = nethead + "Page Width         : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                    PageBeside = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                ElseIf ReadPos = 7 Then
                    nethead = nethead + "Page Start         : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + vbCrLf
                ElseIf ReadPos = 9 Then
                    nethead = nethead + "Top Margin         : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 11 Then
                    nethead = nethead + "Text Height        : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 13 Then
                    nethead = nethead + "Left Margin        : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                    LeftIndent = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                ElseIf ReadPos = 15 Then
                    nethead = nethead + "Text Width         : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                    RightIndent = (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20
                    nethead = nethead + "Right Margin       : " + (PageBeside - (LeftIndent + RightIndent)).ToString() + vbCrLf
                ElseIf ReadPos = 17 Then
                    ' The fourth character from the left is bit 4, so a byte of 16 shows Flip
                    ' Margins.
                    If Mid(Temp1, 4, 1) = "1" Then
                        nethead = nethead + "Flip Margins" + vbCrLf
                    End If
                    If CurByte <> 0 And CurByte <> 16 Then Stop
                ElseIf ReadPos = 18 Then
                    nethead = nethead + "Columns            : " + CurByte.ToString() + vbCrLf
                    If CurByte <> 0 And CurByte <> 1 Then Stop
                ElseIf ReadPos = 19 Then
                    nethead = nethead + "Header Position    : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 21 Then
                    nethead = nethead + "Footer Position    : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 23 Then
                    nethead = nethead + "Columns Space      : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 25 Then
                    If CurByte <> 0 Then Stop
                ElseIf ReadPos = 27 Then
                    nethead = nethead + "Page Position Top  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 29 Then
                    nethead = nethead + "Page Position Left : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                ElseIf ReadPos = 31 Then
                    nethead = nethead + "Line Number Dist.  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                    If CurByte <> 0 And CurByte <> 104 Then Stop
                ElseIf ReadPos = 33 Then
                    If CurByte <> 0 Then Stop
                ElseIf ReadPos = 34 Then
                    If CurByte <> 0 Then Stop
                End If
            Next
        End If

        ' SECTION TABLE PART
        ' ============================================
        If SectionTable > -1 Then
            nethead = nethead & vbCrLf & vbCrLf & "Section Table" & vbCrLf
            nethead = nethead & "-------------"
            i = SectionTable + 1
            fsWri.BaseStream.Position = i - 1
            ' The section table begins with an Int16 count and an Int16 maximum, then one ten-byte
            ' entry per section: an Int32 character position, an Int16 file number and an Int32
            ' location.
            SectionCount = fsWri.ReadInt16()
            nethead = nethead + vbCrLf + "Tables      : " & SectionCount.ToString()
            SectionValue = fsWri.ReadInt16()
            nethead = nethead + vbCrLf + "Max. Tables : " & SectionValue.ToString() + vbCrLf
            For i = 1 To SectionCount
                nethead = nethead & vbCrLf & "Table : " + i.ToString()
                j = fsWri.ReadInt32()
                nethead = nethead & vbCrLf & "   Character Position : " + j.ToString()
                SectionValue = fsWri.ReadInt16()
                nethead = nethead & vbCrLf & "   File Number        : " + SectionValue.ToString()
                j = fsWri.ReadInt32()
                nethead = nethead & vbCrLf & "   Location           : " + j.ToString() & " - " + Hex(j) + vbCrLf
            Next
        End If

        If ParaTable > -1 Then
            ' TEXT PROPERTY PART 
            ' ============================================ 
            nethead = nethead & vbCrLf & vbCrLf & "Paragraph Table" & vbCrLf
            nethead = nethead & "---------------"
            i = ParaTable + 1
            Do
                fsWri.BaseStream.Position = i + 127 - 1
                TempB = fsWri.ReadByte()
                fsWri.BaseStream.Position = i - 1
                TempC = fsWri.ReadInt32()
                ' Each page is dumped with the same layout as in viewWRI. After the dash, FPROP
                ' shows the overall run number, LinesCount + 2, because LinesCount still holds the
                ' previous run's zero-based index: the first run prints 1.
                nethead = nethead & vbCrLf & "FODs : " + TempB.ToString() + vbCrLf
                For j = 1 To TempB
                    C2 = fsWri.ReadInt32()
                    C3 = fsWri.ReadInt16()
                    ReadPos = C2 - TempC
                    nethead = nethead & vbCrLf & "   FPROP    : " + j.ToString() + " - " + (LinesCount + 2).ToString() + vbCrLf
                    nethead = nethead & "   Position : " + TempC.ToString() + " - &H" + Hex(TempC) + vbCrLf
                    nethead = nethead & "   Length   : " + ReadPos.ToString() + vbCrLf
                    nethead = nethead & "   Offset   : " + C3.ToString() + vbCrLf
                    fsWri2.BaseStream.Position = TempC + 1 - 1
                    Buffer = fsWri2.ReadBytes(ReadPos)
                    Temp = WriEncoding.GetString(Buffer)

                    ' OLE ATTRIBUTE & IMAGE PART
                    ' ============================================ 
                    If Buffer(0) = &HE4 Then
                        ' A run starting with &HE4 is dumped as an object header with fields at
                        ' fixed byte offsets. Two- and four-byte little-endian values are rebuilt
                        ' by multiplying each byte by 256, 65536 or 16777216, and sizes are shown
                        ' in twips and in pixels for the form's DPI.
                        nethead = nethead & "             *OLE Object" & vbCrLf
                        nethead = nethead & "               not used      : " + Buffer(1).ToString() + Buffer(2).ToString() + Buffer(3).ToString() + Buffer(4).ToString() + vbCrLf
                        ObjType = Buffer(6)
                        Temp2 = ""
                        Select Case ObjType
                            Case 1
                                Temp2 = "static"
                            Case 2
                                Temp2 = "embedded"
                            Case 3
                                Temp2 = "link"
                        End Select
                        nethead = nethead & "               Object Type   : " + Temp2 + vbCrLf
                        TwipValue = Buffer(8) + 256 * Buffer(9)
                        nethead = nethead & "               Left Offset   : " + TwipValue.ToString() + " - " + ConvertTwipsToPixel(TwipValue, True).ToString() + vbCrLf
                        TwipValue = Buffer(10) + 256 * Buffer(11)
                        nethead = nethead & "               Hor. Size     : " + TwipValue.ToString() + " - " + ConvertTwipsToPixel(TwipValue, True).ToString() + vbCrLf
                        TwipValue = Buffer(12) + 256 * Buffer(13)
                        nethead = nethead & "               Ver. Size     : " + TwipValue.ToString() + " - " + ConvertTwipsToPixel(TwipValue, False).ToString() + vbCrLf
                        nethead = nethead & "               not used      : " + Buffer(14).ToString() + Buffer(15).ToString() + vbCrLf
                        nethead = nethead & "               Data Size     : " + (Buffer(16) + 256 * Buffer(17) + 65536 * Buffer(18) + 16777216 * Buffer(19)).ToString() + vbCrLf
                        nethead = nethead & "               not used      : " + Buffer(20).ToString() + Buffer(21).ToString() + Buffer(22).ToString() + Buffer(23).ToString() + vbCrLf
                        nethead = nethead & "               Object Number : " + Hex(Buffer(24) + 256 * Buffer(25) + 65536 * Buffer(26) + 16777216 * Buffer(27)) + vbCrLf
                        nethead = nethead & "               not used      : " + (Buffer(28) + 256 * Buffer(29)).ToString() + vbCrLf
                        nethead = nethead & "               Header Size   : " + (Buffer(30) + 256 * Buffer(31)).ToString() + vbCrLf
                        nethead = nethead & "               not used      : " + Buffer(32).ToString() + Buffer(33).ToString() + vbCrLf
                        nethead = nethead & "               unknown       : " + Buffer(34).ToString() + Buffer(35).ToString() + " - " + Hex(Buffer(34)) + Hex(Buffer(35)) + vbCrLf
                        nethead = nethead & "               Scale X       : " + (Buffer(36) + 256 * Buffer(37)).ToString() + vbCrLf
                        nethead = nethead & "               Scale Y       : " + (Buffer(38) + 256 * Buffer(39)).ToString() + vbCrLf
                        nethead = nethead & "               OLE Version   : " + Buffer(40).ToString() + vbCrLf
                        nethead = nethead & "               Format ID     : " + Buffer(41).ToString() + vbCrLf
                        nethead = nethead & "               unknown       : " + Buffer(42).ToString() + Buffer(43).ToString() + vbCrLf
                        Temp2 = ""
                        ObjType = Buffer(44) + 256 * Buffer(45) + 65536 * Buffer(46) + 16777216 * Buffer(47)
                        Select Case ObjType
                            Case 1
                                Temp2 = "link"
                            Case 2
                                Temp2 = "embedded"
                            Case 3
                                Temp2 = "static"
                        End Select
                        nethead = nethead & "               Object Type   : " + Temp2 + vbCrLf
                        ' For embedded objects, the class name is a length-prefixed string
                        ' starting at byte 52, and its length counts one final byte that the loop
                        ' leaves out. A finished For loop leaves its counter one past the end, so
                        ' B3 equals StrLen afterwards and the next offsets are computed from it. A
                        ' length of 7 reads bytes 52 to 57 and the next length from bytes 63 to
                        ' 66.
                        If ObjType = 2 Then
                            StrLen = Buffer(48) + 256 * Buffer(49) + 65536 * Buffer(50) + 16777216 * Buffer(51)
                            nethead = nethead & "               String Length : " + StrLen.ToString() + vbCrLf
                            Temp2 = ""
                            For B3 = 1 To StrLen - 1
                                Temp2 = Temp2 & Chr(Buffer(51 + B3))
                            Next
                            nethead = nethead & "               Class Name    : " + Temp2 + vbCrLf
                            nethead = nethead & "               not used      : " + Buffer(51 + B3).ToString() + Buffer(52 + B3).ToString() + Buffer(53 + B3).ToString() + Buffer(54 + B3).ToString() + vbCrLf
                            StrLen = Buffer(56 + B3) + 256 * Buffer(57 + B3) + 65536 * Buffer(58 + B3) + 16777216 * Buffer(59 + B3)
                            nethead = nethead & "               String Length : " + StrLen.ToString() + vbCrLf
                            Temp2 = ""
                            ' StrIdx likewise ends one past the second string, so the object size
                            ' is read from the four bytes right after it.
                            For StrIdx = 1 To StrLen - 1
                                Temp2 = Temp2 & Chr(Buffer(59 + B3 + StrIdx))
                            Next
                            nethead = nethead & "               Location/Size : " + Temp2 + vbCrLf
                            StrLen = Buffer(60 + B3 + StrIdx) + 256 * Buffer(61 + B3 + StrIdx) + 65536 * Buffer(62 + B3 + StrIdx) + 16777216 * Buffer(63 + B3 + StrIdx)
                            nethead = nethead & "               Object Size   : " + StrLen.ToString() + vbCrLf
                            ' The byte after the object data is checked only when it lies inside
                            ' the run.
                            If 63 + StrLen + B3 + StrIdx + 5 <= Buffer.GetUpperBound(0) Then
                                CheckByte = Buffer(63 + StrLen + B3 + StrIdx + 5)
                                If CheckByte > 0 Then Stop
                            End If
                        End If
                    End If

                    ' OLE OBJECT
                    ' ============================================ 
                    F1 = 0
                    ' Object runs are counted by kind for the summary with the same tests as
                    ' viewWRI, but nothing is written or converted. F1 marks the run, so its text
                    ' is not printed.
                    If InStr(1, LCase(Temp), Chr(0) & "pbrush" & Chr(0)) > 0 Or InStr(1, LCase(Temp), Chr(0) & "dib" & Chr(0)) > 0 Then
                        B3 = InStr(1, Temp, "BM")
                        If B3 > 0 Then
                            bmpCount += 1
                            ImageCount += 1
                        ElseIf InStr(1, LCase(Temp), Chr(0) & "dib" & Chr(0)) > 0 Then
                            dibCount += 1
                            ImageCount += 1
                        End If
                        F1 = 1
                    End If

                    If InStr(1, LCase(Temp), "metafilepict") <> 0 Then
                        B3 = InStr(1, Temp, Chr(1) & Chr(0) & Chr(9) & Chr(0))
                        If B3 > 0 Then
                            wmfCount += 1
                            ReadString = Mid(Temp, B3, Len(Temp) - B3 + 1)
                            Mid(ReadString, 1, 1) = Chr(1)
                            ImageCount += 1
                            IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                        End If
                        F1 = 1
                    End If

                    B3 = InStr(1, Temp, Chr(208) & Chr(207) & Chr(17) & Chr(224))
                    If B3 > 0 Then
                        ssCount += 1
                        ReadString = Mid(Temp, B3, Len(Temp) - B3 + 1)
                        ImageCount += 1
                        IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                        F1 = 1
                    End If
                    B3 = InStr(1, LCase(Temp), Chr(0) & "bitmap" & Chr(0))
                    If B3 > 0 Then
                        ddbCount += 1
                        ReadString = Mid(Temp, B3 + 20, Len(Temp) - (B3 + 20) + 1)
                        ImageCount += 1
                        IO.Directory.CreateDirectory(Application.StartupPath & "\write")
                        F1 = 1
                    End If

                    For CharIdx = 1 To Len(Temp) - 1
                        If Mid(Temp, CharIdx, 1) = Chr(9) Then
                            'Tab
                        End If
                        If Mid(Temp, CharIdx, 1) = Chr(13) Then
                            Mid(Temp, CharIdx, 1) = " "
                        End If
                        If Mid(Temp, CharIdx, 1) = Chr(10) Then
                            'line end
                        End If
                    Next
                    ' EndString2 keeps the run's text for the quoted line printed after the
                    ' paragraph details. For runs starting with 227 or 136 it is emptied.
                    EndString2 = Temp

                    LinesCount = LinesCount + 1
                    ReDim Preserve TxtLines(LinesCount)
                    ReDim Preserve LineStart(LinesCount)
                    ReDim Preserve LineEnd(LinesCount)
                    TxtLines(LinesCount) = Temp
                    LineStart(LinesCount) = TempC
                    LineEnd(LinesCount) = C2

                    ' TxtLines is needed here only for the character dump, which locates runs by
                    ' these lengths and quotes text from them. Object runs therefore become spaces
                    ' of the same length.
                    If F1 = 1 Then
                        TxtLines(LinesCount) = Space(Len(Temp))
                    Else
                        B3 = Asc(Left(Temp, 1))
                        If B3 = 227 Or B3 = 136 Then
                            TxtLines(LinesCount) = Space(Len(Temp))
                            EndString2 = ""
                        ElseIf B3 > 127 And B3 < 255 And B3 <> 169 And B3 <> 157 And B3 <> 172 And B3 <> 149 Then
                        End If
                        nethead = nethead & "             *Text" & vbCrLf
                    End If

                    'Paragraph layout tag has start position, length
                    If C3 <> -1 Then
                        'paragraph property 
                        ' ============================================
                        fsWri2.BaseStream.Position = i + C3 + 4 - 1
                        ' Printed as a zero-based file offset, the one the reader seeks to.
                        nethead = nethead & "               PAP Offset    : " & (i + C3 + 4 - 1).ToString() + " - " + Hex(i + C3 + 4 - 1) & vbCrLf
                        B1 = fsWri2.ReadByte()
                        nethead = nethead & "               Size          : " + B1.ToString() + vbCrLf
                        Buffer = fsWri2.ReadBytes(B1)
                        Temp = WriEncoding.GetString(Buffer)
                        TempI = 0
                        If Asc(Left(Temp, 1)) = &H3D Then
                            If Len(Temp) > 2 Then
                                If Asc(Mid(Temp, 3, 1)) = &H1E And Asc(Mid(Temp, 11, 1)) = &HF0 Then
                                End If
                            End If
                        End If
                        If TempI = 0 Then
                            'standard paragraph property
                            For ReadPos = 1 To B1
                                CurByte = Asc(Mid(Temp, ReadPos))
                                Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                                If ReadPos = 1 Then
                                    If Right(Temp1, 1) = "1" Then
                                        nethead = nethead & "               Par. Styled   : yes" & vbCrLf
                                    End If
                                    ' Bits 2 to 5 all set, as in a byte of 60 or 61, are shown as
                                    ' the standard paragraph style.
                                    If Mid(Temp1, 3, 4) = "1111" Then
                                        nethead = nethead & "               Style Code    : " & "Paragraph Standard" & vbCrLf
                                    End If
                                    If CurByte <> 0 And CurByte <> 60 And CurByte <> 61 Then Stop
                                ElseIf ReadPos = 2 Then
                                    Temp2 = ""
                                    ' Same two-bit alignment code as viewWRI, named here in the
                                    ' report. Bit 5, as in a byte of 34 or 35, adds the
                                    ' head-alignment line.
                                    Temp3 = Mid(Temp1, 7, 2)
                                    If Temp3 = "00" Then
                                        Alignment = 0
                                        Temp2 = "Left"
                                    End If
                                    If Temp3 = "01" Then
                                        Alignment = 2
                                        Temp2 = "Center"
                                    End If
                                    If Temp3 = "10" Then
                                        Alignment = 1
                                        Temp2 = "Right"
                                    End If
                                    If Temp3 = "11" Then
                                        Alignment = 0
                                        Temp2 = "Justified"
                                    End If
                                    nethead = nethead & "               Alignment     : " & Temp2 & vbCrLf
                                    If Mid(Temp1, 3, 1) = "1" Then
                                        nethead = nethead & "      Head Alignment     : " & "Left Margin" & vbCrLf
                                    End If
                                    If CurByte > 3 And CurByte <> 34 And CurByte <> 35 Then Stop
                                ElseIf ReadPos = 3 Then
                                    If Mid(Temp1, 4, 4) = "1111" Then
                                        nethead = nethead & "               Char. Style   : " & "Paragraph Standard" & vbCrLf
                                    End If
                                    If CurByte <> &H1E Then Stop
                                ElseIf ReadPos = 4 Then
                                    If CurByte > 0 Then Stop
                                ElseIf ReadPos = 5 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        nethead = nethead & "               Right Indent  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                                    End If
                                ElseIf ReadPos = 7 Then
                                    If CurByte > 0 Then
                                        If B1 > 7 Then
                                            HiByte = Asc(Mid(Temp, ReadPos + 1))
                                        Else
                                            HiByte = 0
                                        End If
                                        nethead = nethead & "               Left Indent   : " + (CurByte + 256 * HiByte).ToString() + " - " + ((CurByte + 256 * HiByte) \ 20).ToString() + vbCrLf
                                    End If
                                ElseIf ReadPos = 9 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        nethead = nethead & "               Hang. Indent  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 20).ToString() + vbCrLf
                                    End If
                                ElseIf ReadPos = 11 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        ' Line spacing is shown raw and divided by 15: 240 gives
                                        ' 16.
                                        nethead = nethead & "               Line Spacing  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))) \ 15).ToString() + vbCrLf
                                    End If
                                ElseIf ReadPos = 13 Then
                                    If CurByte > 0 Then
                                        CurByte = Asc(Mid(Temp, ReadPos))
                                        nethead = nethead & "               Space Before  : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1))).ToString() + vbCrLf
                                    End If
                                ElseIf ReadPos = 15 Then
                                    If CurByte > 0 Then Stop
                                ElseIf ReadPos = 16 Then
                                    If CurByte > 0 Then Stop
                                ElseIf ReadPos = 17 Then
                                    ' Same header and footer bits as viewWRI. The report also
                                    ' reads bit 3 as printing on the first page, bit 4 as a
                                    ' picture paragraph, and bits 5 and 4 together as the border
                                    ' type.
                                    If Mid(Temp1, 8, 1) = "0" Then
                                        nethead = nethead & "               Page Type     : header" & vbCrLf
                                        If Mid(Temp1, 7, 1) = "1" Or Mid(Temp1, 6, 1) = "1" Then
                                            nethead = nethead & "               Paragraph     : header" & vbCrLf
                                        End If
                                    End If
                                    If Mid(Temp1, 8, 1) = "1" Then
                                        nethead = nethead & "               Page Type     : footer" & vbCrLf
                                        If Mid(Temp1, 7, 1) = "1" Or Mid(Temp1, 6, 1) = "1" Then
                                            nethead = nethead & "               Paragraph     : footer" & vbCrLf
                                        End If
                                    End If
                                    If Mid(Temp1, 7, 1) = "0" And Mid(Temp1, 6, 1) = "0" Then
                                        nethead = nethead & "               Paragraph     : normal" & vbCrLf
                                    End If
                                    If Mid(Temp1, 5, 1) = "0" Then
                                        nethead = nethead & "               Print 1 Page  : no" & vbCrLf
                                    End If
                                    If Mid(Temp1, 5, 1) = "1" Then
                                        nethead = nethead & "               Print 1 Page  : yes" & vbCrLf
                                    End If
                                    If Mid(Temp1, 4, 1) = "0" Then
                                        nethead = nethead & "               Paragr. Type  : text" & vbCrLf
                                    End If
                                    If Mid(Temp1, 4, 1) = "1" Then
                                        nethead = nethead & "               Paragr. Type  : picture" & vbCrLf
                                    End If
                                    BorderType = Convert.ToInt32(Mid(Temp1, 3, 2), 2)
                                    If BorderType = 2 Then
                                        nethead = nethead & "               Border Type   : refer to" & vbCrLf
                                    ElseIf BorderType = 1 Then
                                        nethead = nethead & "               Border Type   : all four" & vbCrLf
                                    ElseIf BorderType > 0 Then
                                        Stop
                                    End If
                                    BorderType = Convert.ToInt32(Mid(Temp1, 1, 2), 2)
                                    If BorderType > 0 Then Stop
                                    If CurByte <> 0 And CurByte <> 6 And CurByte <> 7 And
                                            CurByte <> 11 And CurByte <> 14 And CurByte <> 15 And CurByte <> 16 And CurByte <> 43 Then Stop
                                ElseIf ReadPos = 18 Then
                                    If Mid(Temp1, 6, 1) = "1" Then
                                        nethead = nethead & "               Border Loc.   : above" & vbCrLf
                                    End If
                                    If CurByte > 0 And CurByte <> 4 Then Stop
                                ElseIf ReadPos > 18 And ReadPos < 21 Then
                                    If CurByte > 0 Then Stop
                                ElseIf ReadPos = 21 Then
                                    nethead = nethead & "              Distance from text : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1, 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1, 1))) \ 20).ToString() + vbCrLf
                                    If CurByte > 0 And CurByte <> 240 Then Stop
                                ElseIf ReadPos > 22 Then
                                    ' Tab stops are printed from the positions viewWRI reads,
                                    ' every fourth byte from 23, with the next byte as their high
                                    ' byte. The two bytes after that must be zero.
                                    If ReadPos Mod 4 = 3 Then
                                        nethead = nethead & "               Tabstop       : " + (CurByte + 256 * Asc(Mid(Temp, ReadPos + 1, 1))).ToString() + " - " + ((CurByte + 256 * Asc(Mid(Temp, ReadPos + 1, 1))) \ 20).ToString() + vbCrLf
                                    ElseIf ReadPos Mod 4 <> 0 Then
                                        If CurByte > 0 Then Stop
                                    End If
                                End If
                            Next

                            'paragraph text
                            ReadPos = C2 - TempC
                            TextPos = 0
                            For K1 = 0 To LinesCount
                                If TempC >= LineStart(K1) And TempC <= LineEnd(K1) And K1 = LinesCount Then
                                    TextPos = TextPos + (TempC - LineStart(K1))
                                    If B1 > 1 Then
                                        Exit For
                                    End If
                                End If
                                TextPos = TextPos + Len(TxtLines(K1))
                            Next
                        End If
                    Else
                        nethead = nethead & "               Formatting : standard" & vbCrLf
                    End If
                    TempC = C2
                    ' Line feeds are shown as [10] so that each run prints on one report line:
                    ' "end." followed by a line feed prints as 'end.[10]'.
                    If F1 = 0 Then
                        Do
                            B3 = InStr(1, EndString2, Chr(10))
                            If B3 > 0 Then
                                EndString2 = Left(EndString2, B3 - 1) & "[10]" & Right(EndString2, Len(EndString2) - B3)
                            Else
                                Exit Do
                            End If
                        Loop
                        nethead = nethead & "             '" & EndString2 & "'" & vbCrLf
                    End If
                Next
                If C2 > GetWRI.fcMac + 128 Then
                    Exit Do
                End If
                i = i + 128
            Loop
        End If
        If CharTable = ParaTable Then CharTable = -1
        If CharTable > -1 Then
            For j = 1 To 8
                If TableTag(j) = "pnchar" Then
                    ObPosLast = TablePos(j + 1)
                    Exit For
                End If
            Next
            ' READ  C H AR     P R O P E R T Y
            ' ----------------------------------

            nethead = nethead & vbCrLf & vbCrLf & "Character Table" & vbCrLf
            nethead = nethead & "---------------"
            i = CharTable + 1
            Do
                fsWri.BaseStream.Position = i + 127 - 1
                TempB = fsWri.ReadByte()
                fsWri.BaseStream.Position = i - 1
                TempC = fsWri.ReadInt32()
                ' Each character entry prints its file position, length and property offset. An
                ' offset of -1 is printed as standard formatting.
                nethead = nethead & vbCrLf & "FODs : " + TempB.ToString() + vbCrLf
                For j = 1 To TempB
                    nethead = nethead & vbCrLf & "   FPROP    : " + j.ToString() + vbCrLf
                    nethead = nethead & "   Position : " + TempC.ToString() + " - &H" + Hex(TempC) + vbCrLf
                    C2 = fsWri.ReadInt32()
                    C3 = fsWri.ReadInt16()
                    nethead = nethead & "   Length   : " + (C2 - TempC).ToString() + vbCrLf
                    nethead = nethead & "   Offset   : " + C3.ToString() + vbCrLf
                    If C3 = -1 Then
                        TempC = C2
                        nethead = nethead & "               Formatting : standard" & vbCrLf
                    Else
                        fsWri2.BaseStream.Position = i + C3 + 4 - 1
                        nethead = nethead & "               CHP Offset    : " + (i + C3 + 4 - 1).ToString() + " - " + Hex(i + C3 + 4 - 1) & vbCrLf
                        B1 = fsWri2.ReadByte()
                        nethead = nethead & "               Size          : " + B1.ToString() + vbCrLf
                        Buffer = fsWri2.ReadBytes(B1)
                        Temp = WriEncoding.GetString(Buffer)
                        Bold = 0
                        Italic = 0
                        Underline = 0
                        Superscript = 0
                        FontIndex = 0
                        Temp2 = ""
                        For ReadPos = 1 To B1
                            CurByte = Asc(Mid(Temp, ReadPos))
                            Temp1 = Convert.ToString(CurByte, 2).PadLeft(8, "0"c)
                            ' Bits 2 to 5 of the first byte all zero are shown as the standard
                            ' character style.
                            If ReadPos = 1 Then
                                If Mid(Temp1, 3, 4) = "0000" Then
                                    nethead = nethead & "               Style         : " & "Character Standard" & vbCrLf
                                End If
                                If CurByte > 1 Then Stop
                            ElseIf ReadPos = 2 Then
                                'Reading Font
                                Bold = CShort(Val(Right(Temp1, 1)))
                                If Bold = 1 Then Temp2 = Temp2 + "bold, "
                                Italic = CShort(Val(Mid(Temp1, 7, 1)))
                                If Italic = 1 Then Temp2 = Temp2 + "italic, "
                                ' Same font index as in viewWRI, printed with the resolved name
                                ' from FontString(FontIndex + 1).
                                FontIndex = CShort(Convert.ToInt32(Left(Temp1, 6), 2))
                                If FontIndex > 0 Then
                                    nethead = nethead & "               Font Name     : " & FontString(FontIndex + 1) & vbCrLf
                                End If
                            ElseIf ReadPos = 3 Then
                                FontSize = CShort(CurByte / 2)
                                nethead = nethead & "               Font Size     : " & FontSize.ToString() & vbCrLf
                            ElseIf ReadPos = 4 Then
                                Underline = CShort(Val(Right(Temp1, 1)))
                                If Underline = 1 Then Temp2 = Temp2 + "underline, "
                            ElseIf ReadPos = 5 Then
                                If CurByte > 0 Then Stop
                            ElseIf ReadPos = 6 Then
                                ' Offsets 1 to 127 print as superscript and 128 and above as a
                                ' negative subscript: 253 prints subscript (-3).
                                Superscript = CurByte
                                If CurByte > 0 And CurByte < 128 Then
                                    Temp2 = Temp2 + "superscript (" + CurByte.ToString() + "), "
                                ElseIf CurByte > 127 Then
                                    Temp2 = Temp2 + "subscript (" + (-(256 - CurByte)).ToString() + "), "
                                End If
                            ElseIf ReadPos > 6 Then
                                Stop
                            End If
                        Next
                        ' The trailing ", " is removed, so "bold, italic, " prints as "bold,
                        ' italic".
                        If Temp2 <> "" Then
                            Temp2 = Left(Temp2, Len(Temp2) - 2)
                            nethead = nethead & "               Font Style    : " & Temp2 & vbCrLf
                        End If

                        'Reading of text
                        ReadPos = C2 - TempC
                        TextPos = 0
                        For K1 = 0 To LinesCount
                            If TempC >= LineStart(K1) And TempC < LineEnd(K1) Then
                                TextPos = TextPos + (TempC - LineStart(K1))
                                If B1 > 1 Then
                                    ' The quoted text is cut from the matching run at the
                                    ' run-relative offset: TempC 10 bytes into a run gives
                                    ' Mid(TxtLines(K1), 11, length).
                                    Dim txtStart As Integer = TempC - LineStart(K1)
                                    EndString2 = Mid(TxtLines(K1), txtStart + 1, ReadPos)
                                    Do
                                        B3 = InStr(1, EndString2, Chr(10))
                                        If B3 > 0 Then
                                            EndString2 = Left(EndString2, B3 - 1) & "[10]" & Right(EndString2, Len(EndString2) - B3)
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                    nethead = nethead & "             '" & EndString2 & "'" & vbCrLf

                                    StyleVal = 0
                                    If Bold = 1 Then StyleVal = StyleVal + 1
                                    If Italic = 1 Then StyleVal = StyleVal + 2
                                    If Underline = 1 Then StyleVal = StyleVal + 4
                                    Dim StyleFont As Font = New Font(Form1.RichTextBox1.SelectionFont, CType(StyleVal, FontStyle))
                                    If FontIndex > 0 Then
                                        Dim FaceFont As Font = New Font(FontString(FontIndex + 1), Form1.RichTextBox1.SelectionFont.Size, Form1.RichTextBox1.SelectionFont.Style)
                                        ' Using a font marks its FontString2 entry with "*", which
                                        ' shows in the summary's font list.
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If
                                End If
                                If B1 > 2 Then
                                    If FontIndex = 0 Then
                                        Dim SizeFont As Font = New Font(DefaultFont, FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                    Else
                                        Dim SizeFont As Font = New Font(FontString(FontIndex + 1), FontSize, Form1.RichTextBox1.SelectionFont.Style)
                                        If Right(FontString2(FontIndex + 1), 1) <> "*" Then FontString2(FontIndex + 1) = FontString2(FontIndex + 1) & "*"
                                    End If
                                End If
                                Exit For
                            End If
                            TextPos = TextPos + Len(TxtLines(K1))
                        Next
                        TempC = C2
                    End If
                Next
                i = i + 128
                If i - 1 = ObPosLast Then
                    Exit Do
                End If
            Loop
        End If

        fsWri2.Close()
        fsWri.Close()
        'Setting Status
        Temp2 = ""
        TheWord = ""
        ' The summary names each object kind with its count. Left(Temp2, Len - 2) then drops the
        ' final ", " or the two spaces after "unknown", so "2 x BMP, 1 x WMF, " becomes "2 x BMP,
        ' 1 x WMF".
        If Hex(GetWRI.wIdent) = "BE31" Then
            TheWord = "Write for Windows Document without OLE objects"
            Temp2 = TheWord & vbCrLf & vbCrLf
        Else
            TheWord = "Write for Windows Document with " & ImageCount.ToString & " OLE object(s)"
            Temp2 = ""
            If bmpCount > 0 Then Temp2 = Temp2 + bmpCount.ToString & " x BMP, "
            If dibCount > 0 Then Temp2 = Temp2 + dibCount.ToString & " x DIB, "
            If wmfCount > 0 Then Temp2 = Temp2 + wmfCount.ToString & " x WMF, "
            If ssCount > 0 Then Temp2 = Temp2 + ssCount.ToString & " x SS, "
            If ddbCount > 0 Then Temp2 = Temp2 + ddbCount.ToString & " x DDB, "
            If Temp2 = "" Then Temp2 = "unknown  "
            Temp2 = TheWord & vbCrLf & Left(Temp2, Len(Temp2) - 2) & vbCrLf & vbCrLf
        End If
        If FontsNum > 0 Then
            Temp2 = Temp2 + "Fonts: "
            i = 0
            EndString = ""
            For j = 1 To FontsNum
                ' VB compares a string with Nothing as if it were empty, so entries never filled,
                ' such as font entries of -1, are skipped. The first name follows "Fonts: ", and
                ' later names are indented by seven spaces to line up under it.
                If FontString2(j) <> Nothing Then
                    If j = 1 Then
                        EndString = EndString + FontString2(j) + vbCrLf
                    Else
                        EndString = EndString + "       " + FontString2(j) + vbCrLf
                    End If
                End If
            Next
            EndString = Left(EndString, Len(EndString) - 2)
            Temp2 = Temp2 + EndString
        End If

        ' The summary comes first, then a blank line and the detailed dump.
        nethead = Temp2 + vbCrLf & vbCrLf & nethead
        getWRIHeader = nethead
        Form1.ToolStripStatusLabel1.Text = TheWord
    End Function

    ''' <summary>
    ''' System.Drawing falls back to another family when the requested one is not available. The
    ''' created font's Name therefore matches the request, ignoring case, only for an installed
    ''' face.
    ''' </summary>
    Public Function IsFontInstalled(ByVal FontName As String) As Boolean
        Dim isInstalled As Boolean

        Using testFont = New Font(FontName, 10)
            isInstalled = (String.Compare(FontName, testFont.Name, StringComparison.InvariantCultureIgnoreCase) = 0)
        End Using

        Return (isInstalled)
    End Function
    ''' <summary>
    ''' Twips are 1/1440 inch, so the value times the form's DPI gives pixels: 2880 twips at 96 DPI
    ''' gives 192. The Double product is converted to Long on return.
    ''' </summary>
    Private Function ConvertTwipsToPixel(ByVal lngTwips As Long, ByVal blnHorizontal As Boolean) As Long
        'Buffer Graphics Output Window Form1
        Using GR As System.Drawing.Graphics = Form1.CreateGraphics()
            If blnHorizontal = True Then
                Return (lngTwips / 1440) * GR.DpiX
            Else
                Return (lngTwips / 1440) * GR.DpiY
            End If
        End Using
    End Function

    'Sets the line spacing of the selected text in a RichTextBox
    '----------------
    'SpacingRule: line spacing rule; LineSpacing: spacing in twips
    'Uses the EM_SETPARAFORMAT message to set the line spacing
    <DllImport("user32", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Private Function SendMessage(ByVal hWnd As System.Runtime.InteropServices.HandleRef,
             ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As Paraformat2) As Integer
    End Function
    ''' <summary>
    ''' Locks redrawing of one window at a time; a handle of 0 releases the lock.
    ''' </summary>
    Friend Declare Function LockWindowUpdate Lib "user32" (ByVal hWnd As Integer) As Integer

    Private Const EM_LINEFROMCHAR = &HC9
    Private Const EM_LINEINDEX = &HBB
    Private Const EM_SETPARAFORMAT = &H447
    Private Const PFM_LINESPACING = &H100

    ''' <summary>
    ''' Sends EM_SETPARAFORMAT to the control with only the line-spacing mask set, so the rule and
    ''' dyLineSpacing are the only fields the control takes from the structure. The change applies
    ''' to the paragraphs of the current selection, and a zero reply is reported in a message box.
    ''' </summary>
    Public Sub SelLineSpacing(ByVal rtbTarget As RichTextBox, ByVal SpacingRule As Byte,
                     Optional ByVal LineSpacing As Integer = 20)

        Dim pFormat As New Paraformat2()
        Dim Res As Integer

        ' rgxTabs is marshalled as a fixed array of 32 Integers, so it is given 32 elements, 0 to
        ' 31, before the structure is passed.
        ReDim pFormat.rgxTabs(31)
        ' Set size of structure
        pFormat.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(pFormat)
        ' Want only linespacing bits
        pFormat.dwMask = PFM_LINESPACING
        pFormat.bLineSpacingRule = SpacingRule
        pFormat.dyLineSpacing = LineSpacing

        Res = SendMessage(New HandleRef(rtbTarget, rtbTarget.Handle), EM_SETPARAFORMAT, 1, pFormat)
        If Res = 0 Then
            System.Windows.Forms.MessageBox.Show("EM_SETPARAFORMAT Failed")
        End If
    End Sub

    ''' <summary>
    ''' Managed copy of the Win32 PARAFORMAT2 structure, passed by reference through SendMessage.
    ''' The fields must keep this order and these sizes, because cbSize comes from Marshal.SizeOf
    ''' and the control reads each field by its position.
    ''' </summary>
    Private Structure Paraformat2
        ' Size of structure in memory
        Public cbSize As UInteger
        ' Mask of valid bits
        Public dwMask As UInteger
        Public wNumbering As UShort
        Public wEffects As UShort
        Public dxStartIndent As Integer
        Public dxRightIndent As Integer
        Public dxOffset As Integer
        Public wAlignment As UShort
        Public cTabCount As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)>
        Public rgxTabs As Integer()
        Public dySpaceBefore As Integer
        Public dySpaceAfter As Integer
        ' Line spacing depending on Rule
        Public dyLineSpacing As Integer
        Public sStyle As Short
        ' 0 = space at least dyLineSpacing, 3 = dyLineSpacing = 20 * linespacing_in_lines
        Public bLineSpacingRule As Byte
        Public bOutlineLevel As Byte
        Public wShadingWeight As UShort
        Public wShadingStyle As UShort
        Public wNumberingStart As UShort
        Public wNumberingStyle As UShort
        Public wNumberingTab As UShort
        Public wBorderSpace As UShort
        Public wBorderWidth As UShort
        Public wBorders As UShort
    End Structure
End Module
