' Turns the plain text of a RichTextBox into RTF with colored strings, comments, numbers and
' keyword groups, and writes that RTF back into the control in one step. HighLightRichEdit is the
' entry point. On first use it reads font, delimiter and keyword settings from ResourceStrings and
' builds an RTF head and tail for each style. SyntaxColoring then cuts the text into chunks and
' pieces and hands each piece to colorizeWords, which runs every word through checkString,
' checkComment and checkBoundary to wrap it in those heads and tails. mStringState and
' mCommentState carry an open string or comment from word to word and across pieces, and are reset
' only at the start of each pass.
Imports System.Windows.Forms
Imports System.Drawing

Public Class CSyntax
    ''' <summary>
    ''' Raised from SyntaxColoring with a whole percentage of chunks handled, and only when that
    ''' value differs from the last one raised.
    ''' </summary>
    Public Event Progress(ByVal Value As Integer)

    ' syntax definitions already loaded
    Private bSyntaxFromTXT As Boolean

    ''' <summary>
    ''' Collects the RTF output of one SyntaxColoring pass. It is emptied with Reset at the end of
    ''' each pass, so output from one call does not carry into the next call on the same instance.
    ''' </summary>
    Private sb As CStringBuilder

    Private mReserved As String

    ' string delimiters
    Private mSTRING_DELIMITER As String
    ''' <summary>
    ''' Set only from the general settings in loadRTFHead. An empty value turns that kind of string
    ''' off in checkString, and each block pair is used only when both its start and its end are
    ''' set.
    ''' </summary>
    Private mCHAR_DELIMITER As String
    Private mSTRING_BLOCK_START As String
    Private mSTRING_BLOCK_END As String
    Private mSTRING_BLOCK2_START As String
    Private mSTRING_BLOCK2_END As String

    ''' <summary>
    ''' One style for all string kinds. loadSyntaxRTF turns it into the head and tail that
    ''' checkString puts around string text.
    ''' </summary>
    Private mStringFont As CFont
    Private mStringHeadRTF As String
    Private mStringTailRTF As String

    Private mNumberFont As CFont
    Private mNumberHeadRTF As String
    Private mNumberTailRTF As String

    ' intersection characters
    Private mNumBoundaries As Integer

    ''' <summary>
    ''' Parallel arrays indexed from 1 to mNumBoundaries and grown together by addBoundary, so index
    ''' 0 is never filled. mBoundaryWords holds one delimited word list per group.
    ''' </summary>
    Private mBoundaryWords() As String
    Private mBoundaryNames() As String
    Private mBoundaryFonts() As CFont
    Private mBoundaryStartRTF() As String
    Private mBoundaryEndRTF() As String

    ''' <summary>
    ''' Read by addBoundary when it stores words and by checkBoundary when it looks them up. When it
    ''' is false, both sides upper-case, so matching ignores case.
    ''' </summary>
    Private mCASE_SENSITIVE As Boolean

    ' comment tokens
    Private mCOMMENT_TOKEN_R As String
    ''' <summary>
    ''' Two independent comment tokens. Through mCommentState 1 or 2, checkComment remembers which
    ''' token opened a comment and closes it only with that same token.
    ''' </summary>
    Private mCOMMENT_TOKEN As String
    Private mMULTILINE_COMMENTS As Boolean

    Private mCommentFont As CFont
    Private mCommentHeadRTF As String
    Private mCommentTailRTF As String

    Private mUrlStart As String
    ''' <summary>
    ''' Color table that configLine fills with every fore and back color. The heads built in
    ''' loadSyntaxRTF and mRTFCodeHead read it, so all fonts must be configured first.
    ''' </summary>
    Private mCOLORS As CColor
    Private mRTFCodeHead As String
    ''' <summary>
    ''' Words of the piece colorizeWords is handling. This is a shared field that each call
    ''' overwrites.
    ''' </summary>
    Private mWords() As String

    ''' <summary>
    ''' Comment state is 0 outside a comment and 1 or 2 inside one opened by mCOMMENT_TOKEN_R or
    ''' mCOMMENT_TOKEN. String state is 0 outside a string, 1 for the string delimiter, 2 for the
    ''' char delimiter, 3 for the first block and 4 for the second.
    ''' </summary>
    Private mCommentState As Integer
    Private mStringState As Integer

    ''' <summary>
    ''' Creates the color table, the three fixed style fonts and the output builder. No settings are
    ''' read until the first HighLightRichEdit call.
    ''' </summary>
    Sub New()
        mCOLORS = New CColor

        mStringFont = New CFont
        mCommentFont = New CFont
        mNumberFont = New CFont

        sb = New CStringBuilder

    End Sub

    ' highlights the given RichEdit
    Public Sub HighLightRichEdit(ByRef ctrl As RichTextBox)
        Dim selectionStart As Long
        Dim selectionLength As Long

        ' Settings load once per instance, and later calls reuse the stored heads and tails.
        If Not bSyntaxFromTXT Then
            loadSyntaxRTF()
        End If

        ' Assigning Rtf in SyntaxColoring replaces the whole content, so the selection is saved
        ' here and restored afterwards by position and length.
        selectionStart = ctrl.SelectionStart

        selectionLength = ctrl.SelectionLength

        SyntaxColoring(ctrl)
        ctrl.SelectionStart = selectionStart

        ctrl.SelectionLength = selectionLength

    End Sub


    Private Sub loadSyntaxRTF()
        Dim I As Integer

        ' loadRTFHead must run first. It configures every font and fills mCOLORS, and the
        ' getRtfHead calls below and ComStr both depend on that.
        loadRTFHead()

        ' save bold, italic, underline etc.
        mCommentHeadRTF = mCommentFont.getRtfHead(Me.mCOLORS)
        mCommentTailRTF = mCommentFont.getRtfTail()

        mStringHeadRTF = mStringFont.getRtfHead(Me.mCOLORS)
        mStringTailRTF = mStringFont.getRtfTail()

        mNumberHeadRTF = mNumberFont.getRtfHead(Me.mCOLORS)
        mNumberTailRTF = mNumberFont.getRtfTail()

        ' ComStr is read only after all fonts, including those of the keyword groups added in
        ' loadRTFHead, have registered their colors.
        mRTFCodeHead = mCOLORS.ComStr()

        ' go through the boundaries

        For I = 1 To mNumBoundaries
            ' One head and one tail per keyword group, using the same 1-based indexes that
            ' addBoundary assigned.
            mBoundaryStartRTF(I) = mBoundaryFonts(I).getRtfHead(Me.mCOLORS)
            mBoundaryEndRTF(I) = mBoundaryFonts(I).getRtfTail()
        Next I


        bSyntaxFromTXT = True
    End Sub

    ''' <summary>
    ''' Reads each style resource, splits it into entries at resource 730, and passes each entry to
    ''' configLine with the position of the resource 736 separator. General settings are parsed
    ''' inline instead: the trimmed, upper-cased text before the separator is the key and the
    ''' trimmed text after it is the value. A key that matches no case is ignored.
    ''' </summary>
    Private Sub loadRTFHead()
        Dim lp As Integer
        Dim I As Integer
        Dim t As String
        Dim temp() As String
        Dim t2 As String
        Dim str As String

        ' comment font
        temp = Split(ResourceStrings.GetString(602), ResourceStrings.GetString(730))

        For I = 0 To UBound(temp)

            str = temp(I)
            ' These are the same three replacements the text gets in SyntaxColoring, applied
            ' before the entry is split into key and value.
            Me.replaceSpecialChars(str)

            lp = InStr(str, ResourceStrings.GetString(736))

            configLine(str, lp, mCommentFont)

        Next I

        ' string font
        temp = Split(ResourceStrings.GetString(742), ResourceStrings.GetString(730))

        For I = 0 To UBound(temp)

            str = temp(I)
            Me.replaceSpecialChars(str)

            lp = InStr(str, ResourceStrings.GetString(736))

            configLine(str, lp, mStringFont)

        Next I

        ' number font
        temp = Split(ResourceStrings.GetString(872), ResourceStrings.GetString(730))

        For I = 0 To UBound(temp)

            str = temp(I)
            Me.replaceSpecialChars(str)

            lp = InStr(str, ResourceStrings.GetString(736))

            configLine(str, lp, mNumberFont)

        Next I

        ' general settings
        temp = Split(ResourceStrings.GetString(4472), ResourceStrings.GetString(730))

        For I = 0 To UBound(temp)

            ' Unlike font entries, general settings skip replaceSpecialChars and are not checked
            ' for an empty key or value.
            str = temp(I)

            lp = InStr(str, ResourceStrings.GetString(736))
            t = Trim(Left(str, lp - 1))
            t2 = Trim(Right(str, Len(str) - lp))
            Select Case UCase(t)
                Case ResourceStrings.GetString(4766)

                    ' setting start for comments
                Case ResourceStrings.GetString(4782) : mCOMMENT_TOKEN_R = t2
                Case ResourceStrings.GetString(4808) : mCOMMENT_TOKEN = t2

                Case ResourceStrings.GetString(4834)
                    ' A flag becomes true only when the lower-cased value equals resource 4868.
                    ' Any other value, including an empty one, leaves it false.
                    mMULTILINE_COMMENTS = (LCase(t2) = ResourceStrings.GetString(4868))

                Case ResourceStrings.GetString(4874) : mSTRING_DELIMITER = t2
                Case ResourceStrings.GetString(4902) : mCHAR_DELIMITER = t2
                Case ResourceStrings.GetString(4932) : mSTRING_BLOCK_START = t2
                Case ResourceStrings.GetString(4956) : mSTRING_BLOCK_END = t2
                Case ResourceStrings.GetString(4982) : mSTRING_BLOCK2_START = t2
                Case ResourceStrings.GetString(5008) : mSTRING_BLOCK2_END = t2

                Case ResourceStrings.GetString(5036)
                    mCASE_SENSITIVE = (LCase(t2) = ResourceStrings.GetString(4868))

                Case ResourceStrings.GetString(5050) : mUrlStart = t2

            End Select

        Next I

        ' addBoundary reads mCASE_SENSITIVE when it runs, so these calls come after the general
        ' settings above, the only place that sets it. Call order is also lookup priority, because
        ' checkBoundary uses the first group that contains a word.
        addBoundary(ResourceStrings.GetString(986), ResourceStrings.GetString(1004), ResourceStrings.GetString(1134))
        addBoundary(ResourceStrings.GetString(2598), ResourceStrings.GetString(872), ResourceStrings.GetString(2618))
        addBoundary(ResourceStrings.GetString(2682), ResourceStrings.GetString(1004), ResourceStrings.GetString(2702))

    End Sub

    ''' <summary>
    ''' Applies three exact binary replacements in sequence, each on the result of the one before,
    ''' so a later replacement also sees text produced by an earlier one.
    ''' </summary>
    Private Sub replaceSpecialChars(ByRef E As String)
        E = Replace(Replace(Replace(E, ResourceStrings.GetString(5068), ResourceStrings.GetString(5074), 1, -1, CompareMethod.Binary), ResourceStrings.GetString(5082), ResourceStrings.GetString(5088), 1, -1, CompareMethod.Binary), ResourceStrings.GetString(5096), ResourceStrings.GetString(5102), 1, -1, CompareMethod.Binary)
    End Sub

    ' Boundary new entries
    Private Sub addBoundary(ByVal boundaryName As String, ByVal fontDef As String, ByVal words As String)
        ' Adds a keyword group at the next 1-based index and configures its font from the fontDef
        ' entries, as configLine does for the fixed styles. Its words are stored as one string:
        ' resource 5110 first, then each trimmed word followed by Chr(3).
        Dim pos As Integer
        Dim lp As Integer
        Dim temp() As String
        Dim t As String

        mNumBoundaries = mNumBoundaries + 1

        ' ReDim Preserve keeps the earlier groups. Each array grows by one, so index
        ' mNumBoundaries is the new group.
        ReDim Preserve mBoundaryWords(mNumBoundaries)
        ReDim Preserve mBoundaryNames(mNumBoundaries)
        ReDim Preserve mBoundaryFonts(mNumBoundaries)
        ReDim Preserve mBoundaryStartRTF(mNumBoundaries)
        ReDim Preserve mBoundaryEndRTF(mNumBoundaries)

        mBoundaryFonts(mNumBoundaries) = New CFont
        mBoundaryNames(mNumBoundaries) = boundaryName
        mBoundaryWords(mNumBoundaries) = ResourceStrings.GetString(5110)
        temp = Split(fontDef, ResourceStrings.GetString(730))

        For lp = 0 To UBound(temp)

            t = temp(lp)
            replaceSpecialChars(t)
            pos = InStr(t, ResourceStrings.GetString(736))
            configLine(t, pos, mBoundaryFonts(mNumBoundaries))

        Next lp

        temp = Split(words, ResourceStrings.GetString(730))
        For lp = 0 To UBound(temp)

            t = temp(lp)

            ' Example with case-insensitive settings and the entries " if " and "Else": the list
            ' gains "IF" and "ELSE", each followed by Chr(3).
            mBoundaryWords(mNumBoundaries) = mBoundaryWords(mNumBoundaries) & IIf(mCASE_SENSITIVE, Trim(t), UCase(Trim(t))) & Chr(3)

        Next lp
    End Sub

    ' sets the font settings of one definition line on the given CFont object
    Private Sub configLine(ByVal strObj As String, ByVal lp As Integer, ByRef rtf_font As CFont)
        ' lp is the separator position in strObj. The key is the text before it, trimmed and
        ' lower-cased; the value is the text after it, trimmed. Entries with an empty key or value
        ' change nothing. A color value is parsed by CInt as one whole ARGB integer.
        Dim t As String, t2 As String
        t = Trim(Left(strObj, lp - 1))
        t2 = Trim(Right(strObj, Len(strObj) - lp))
        If (Not (t = "")) And (Not (t2 = "")) Then
            Select Case LCase(t)
                Case ResourceStrings.GetString(5116)

                    rtf_font.bForecolor = True
                    rtf_font.ForeColor = System.Drawing.Color.FromArgb(CInt(t2)) ' umrechnung in Farbe

                    ' Every color used by any font is also registered in mCOLORS, which the RTF
                    ' heads built later read.
                    mCOLORS.AddColor(Color.FromArgb(CInt(CLng(t2))))

                Case ResourceStrings.GetString(5138)

                    rtf_font.bBackcolor = True
                    rtf_font.BackColor = System.Drawing.Color.FromArgb(CInt(t2)) ' umrechnung in Farbe

                    mCOLORS.AddColor(Color.FromArgb(CInt(CLng(t2))))

                Case ResourceStrings.GetString(5160)
                    rtf_font.bold = (LCase(t2) = ResourceStrings.GetString(4868))

                Case ResourceStrings.GetString(5172)
                    rtf_font.italic = (LCase(t2) = ResourceStrings.GetString(4868))

                Case ResourceStrings.GetString(5188)
                    rtf_font.underline = (LCase(t2) = ResourceStrings.GetString(4868))

                Case ResourceStrings.GetString(5210)
                    rtf_font.strike = (LCase(t2) = ResourceStrings.GetString(4868))

            End Select

        End If
    End Sub

    ' commit coloring textboxes
    Private Sub SyntaxColoring(ByRef c As RichTextBox)
        ' Builds the whole document in sb: a header, then each chunk escaped and colored piece by
        ' piece, then resource 5096 at the end. The result is assigned to c.Rtf in one step. Empty
        ' text returns before anything is appended and before the states are reset.
        Dim s() As String, str As String
        Dim arrString() As String
        Dim l1 As Long, lLaenge As Long
        Dim peak As Long, peakFull As Long
        Dim lAltePRO As Integer, lNeuePRO As Integer
        Dim lSize As Integer

        str = c.Text

        lLaenge = Len(str)
        If lLaenge = 0 Then Exit Sub

        ' The font size is rounded to a whole number and doubled, with one added when its
        ' remainder by 3 is 2. So 11 gives 23, 10 gives 20 and 12 gives 24.
        lSize = CInt(c.Font.Size)
        If ((lSize Mod 3) = 2) Then
            lSize = lSize * 2 + 1
        Else
            lSize = lSize * 2
        End If

        sb.Append(ResourceStrings.GetString(5226) & mRTFCodeHead & ResourceStrings.GetString(5330) & lSize & ResourceStrings.GetString(132))


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' break up the code into blocks of about 4000 characters
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        mCommentState = 0 ' go out off commentsections
        ' Both states start at zero each pass and are not reset between chunks or pieces, so a
        ' multiline comment or a block string continues across them.
        mStringState = 0
        lAltePRO = 0
        peakFull = 1

        ' One slot per 4000 characters, plus one, and slot 0 stays unused. For 9000 characters
        ' this gives CInt(3.25) = 3. The loop leaves through Exit_For as soon as no separator
        ' remains.
        ReDim arrString(CInt(lLaenge / 4000 + 1))
        For peak = 1 To UBound(arrString)

            ' A chunk runs from peakFull up to the first GetString(5404) found at least 4000
            ' characters later, without it: each piece split off below is followed by GetString(5484),
            ' so a kept separator would add an empty piece. No piece spans two chunks.
            l1 = InStr(CInt(peakFull + 4000), str, ResourceStrings.GetString(5404), CompareMethod.Text)
            ' No separator was found from peakFull + 4000 onward, which includes a start past the
            ' end of the text. The rest of the text becomes the last chunk, and peakFull = -1
            ' marks it as the last.
            If (l1 = 0) Then
                l1 = lLaenge
                arrString(peak) = Mid(str, CInt(peakFull), CInt(l1 - peakFull + 1))
                peakFull = -1
            Else
                ' Example: with 9000 characters and the first separator found at 4010, chunk 1 is
                ' characters 1 to 4009 and the next search starts at 8011. If nothing is found
                ' there, chunk 2 is characters 4011 to 9000.
                arrString(peak) = Mid(str, CInt(peakFull), CInt(l1 - peakFull))
                peakFull = l1 + 1
            End If

            ' The first three replacements match replaceSpecialChars. The others swap further
            ' resources, and the loop below swaps them back on each piece after coloring, so
            ' colorizeWords sees the swapped forms while the output keeps the originals.
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5068), ResourceStrings.GetString(5074), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5082), ResourceStrings.GetString(5088), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5096), ResourceStrings.GetString(5102), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5410), ResourceStrings.GetString(5416), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5426), ResourceStrings.GetString(5432), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(48), ResourceStrings.GetString(5442), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5452), ResourceStrings.GetString(5458), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5468), ResourceStrings.GetString(5474), 1, -1, CompareMethod.Binary)
            arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5468), ResourceStrings.GetString(5474), 1, -1, CompareMethod.Binary)

            ' Split on the same separator that bounds chunks. Each piece then goes through
            ' colorizeWords, which changes it in place through ByRef.
            s = Split(arrString(peak), ResourceStrings.GetString(5404), -1, CompareMethod.Binary)

            For l1 = 0 To UBound(s)

                colorizeWords(s(l1))
                ' arrString(peak) is reused as scratch space for the current piece, because the
                ' chunk was already split into s.
                arrString(peak) = Replace(s(l1), ResourceStrings.GetString(5416), ResourceStrings.GetString(5410), 1, -1, CompareMethod.Binary)
                arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5432), ResourceStrings.GetString(5426), 1, -1, CompareMethod.Binary)
                arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5442), ResourceStrings.GetString(48), 1, -1, CompareMethod.Binary)
                arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5458), ResourceStrings.GetString(5452), 1, -1, CompareMethod.Binary)
                arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5474), ResourceStrings.GetString(5468), 1, -1, CompareMethod.Binary)
                arrString(peak) = Replace(arrString(peak), ResourceStrings.GetString(5474), ResourceStrings.GetString(5468), 1, -1, CompareMethod.Binary)

                ' Every piece, including the last one of a chunk, is followed by resource 5484
                ' before it is appended.
                arrString(peak) = arrString(peak) & ResourceStrings.GetString(5484)

                sb.Append(arrString(peak))
            Next l1
            ' The final chunk leaves here before the progress check, so Progress is raised only
            ' for earlier chunks. With three slots, chunk 1 reports CInt(100 / 3) = 33.
            If peakFull = -1 Then GoTo Exit_For
            lNeuePRO = CInt(peak * 100 / UBound(arrString))
            If Not (lAltePRO = lNeuePRO) Then
                lAltePRO = lNeuePRO
                RaiseEvent Progress(lAltePRO)
            End If


        Next peak
Exit_For:

        s = Nothing

        'assemble complete RTF code
        c.Rtf = sb.toString1 & ResourceStrings.GetString(5096)

        ' delete text after output value of the commitment
        sb.Reset()
    End Sub

    ' colors the single words of a line
    Private Sub colorizeWords(ByRef e As String)
        ' Splits the piece at resource 132, colors each word in place, puts 132 back after every
        ' word except the last, and joins the words again. The string check runs only outside
        ' comments. A word not in a string gets the comment check, and the keyword or number check
        ' runs only if no token was handled and no comment is open.
        Dim removeCRFont As Boolean, lp As Long, lengthString As Integer

        mWords = Split(e, ResourceStrings.GetString(132), -1, CompareMethod.Binary)

        lengthString = UBound(mWords)
        For lp = 0 To lengthString

            ' removeCRFont is updated only outside comments. Inside one, it keeps the value from
            ' the previous word of this piece, or False for the first word.
            If mCommentState = 0 Then removeCRFont = checkString(mWords(lp), (lp = lengthString))

            If Not removeCRFont Then
                If checkComment(mWords(lp), (lp = lengthString), 1) Then
                    ' checkComment leaves resources 5498 and 5504 where it handled tokens so that
                    ' it cannot find them again. Here they become the real tokens again, once all
                    ' checks on the word are done.
                    If Not (mCOMMENT_TOKEN_R = "") Then mWords(lp) = Replace(mWords(lp), ResourceStrings.GetString(5498), mCOMMENT_TOKEN_R, 1, -1, CompareMethod.Binary)
                    If Not (mCOMMENT_TOKEN = "") Then mWords(lp) = Replace(mWords(lp), ResourceStrings.GetString(5504), mCOMMENT_TOKEN, 1, -1, CompareMethod.Binary)
                Else
                    If mCommentState = 0 Then checkBoundary(mWords(lp))
                End If
            End If
            If lp <> lengthString Then mWords(lp) = mWords(lp) & ResourceStrings.GetString(132)
        Next lp

        e = Join(mWords, "")

    End Sub

    ' handles the string states of a word
    Private Function checkString(ByRef e As String, ByVal lastword As Boolean) As Boolean
        ' Opening a string puts mStringHeadRTF before the word and closing puts mStringTailRTF
        ' after it, so one head and tail pair can span many words and pieces. The opening
        ' delimiter must start the word. Delimiters are tried in the order string, char, block,
        ' second block, and the first match wins.
        Select Case mStringState
            Case 0
                If Not (mSTRING_DELIMITER = "") Then
                    If InStr(1, e, mSTRING_DELIMITER, CompareMethod.Binary) = 1 Then
                        mStringState = 1
                        ' The head is added before the closing search, so that search skips
                        ' Len(head) + Len(delimiter) characters. With a 20-character head and a
                        ' one-character delimiter, it starts at position 22.
                        e = mStringHeadRTF & e
                        checkString = True
                        ' When the opening word is also the last word, or holds the closing delimiter
                        ' after the opening one, the recursive call closes the string on that word.
                        If lastword Or InStr(Len(mStringHeadRTF) + Len(mSTRING_DELIMITER) + 1, e, mSTRING_DELIMITER, CompareMethod.Binary) > 0 Then checkString(e, True)
                        Exit Select
                    End If
                End If
                If Not (mCHAR_DELIMITER = "") Then
                    If InStr(1, e, mCHAR_DELIMITER, CompareMethod.Binary) = 1 Then
                        mStringState = 2
                        e = mStringHeadRTF & e
                        checkString = True
                        If lastword Or InStr(Len(mStringHeadRTF) + Len(mCHAR_DELIMITER) + 1, e, mCHAR_DELIMITER, CompareMethod.Binary) > 0 Then checkString(e, True)
                        Exit Select
                    End If
                End If
                If Not (mSTRING_BLOCK_START = "") And Not (mSTRING_BLOCK_END = "") Then
                    If InStr(1, e, mSTRING_BLOCK_START, CompareMethod.Binary) = 1 Then
                        mStringState = 3
                        e = mStringHeadRTF & e
                        checkString = True
                        ' A block string re-enters in state 3 at once, so a word that also holds
                        ' the block end closes the string on that same word. Unlike states 1 and
                        ' 2, block strings do not close at the last word of a piece.
                        checkString(e, lastword)
                        Exit Select
                    End If
                End If
                If Not (mSTRING_BLOCK2_START = "") And Not (mSTRING_BLOCK2_END = "") Then
                    If InStr(1, e, mSTRING_BLOCK2_START, CompareMethod.Binary) = 1 Then
                        mStringState = 4
                        e = mStringHeadRTF & e
                        checkString = True
                        checkString(e, lastword)
                    End If
                End If

            ' Strings opened by the string or char delimiter close at the word that holds their
            ' closing delimiter, or else at the last word of the line.
            Case 1, 2
                checkString = True
                If lastword Or InStr(1, e, IIf(mStringState = 1, mSTRING_DELIMITER, mCHAR_DELIMITER), CompareMethod.Binary) > 0 Then
                    e = e & mStringTailRTF
                    mStringState = 0
                End If

            Case 3
                checkString = True
                ' A one-character word never closes a block string. InStrRev with -1 searches the
                ' whole word for the end token.
                If Not (mSTRING_BLOCK_START = "") And Not (mSTRING_BLOCK_END = "") And Len(e) > 1 Then
                    If Not (InStrRev(e, mSTRING_BLOCK_END, -1, CompareMethod.Binary) = 0) Then
                        mStringState = 0
                        e = e & mStringTailRTF
                    End If
                End If

            Case 4
                checkString = True
                If Not (mSTRING_BLOCK2_START = "") And Not (mSTRING_BLOCK2_END = "") And Len(e) > 1 Then
                    If Not (InStrRev(e, mSTRING_BLOCK2_END, -1, CompareMethod.Binary) = 0) Then
                        mStringState = 0
                        e = e & mStringTailRTF
                    End If
                End If

        End Select
    End Function

    ' colors numbers and words found in the boundaries,
    ' returns true if a boundary word was colored
    Private Function checkBoundary(ByRef e As String) As Boolean
        ' Numbers are tested first with IsNumeric and get the number style, but the function then
        ' returns False. Other words are searched for, enclosed by resource 5110 on both sides, in
        ' each group in creation order. They get the style of the first group that holds them, and
        ' the function returns True.
        Dim found As Boolean, lp As Integer
        Dim notFound As Boolean

        ' check variable type
        If IsNumeric(e) Then

            e = mNumberHeadRTF & e & mNumberTailRTF
        Else

            For lp = 1 To mNumBoundaries
                ' The check must match, to a case sensitive or insensitive
                If mCASE_SENSITIVE Then
                    ' The case-insensitive branch upper-cases the word to match the upper-cased
                    ' list built by addBoundary.
                    notFound = (InStr(1, mBoundaryWords(lp), ResourceStrings.GetString(5110) & e & ResourceStrings.GetString(5110), CompareMethod.Binary) = 0)
                    If Not notFound Then found = True
                Else
                    notFound = (InStr(1, mBoundaryWords(lp), ResourceStrings.GetString(5110) & UCase(e) & ResourceStrings.GetString(5110), CompareMethod.Binary) = 0)
                    If Not notFound Then found = True
                End If
                ' the first found value will be used
                If found Then
                    e = mBoundaryStartRTF(lp) & e & mBoundaryEndRTF(lp)
                    ' return true to signal that something has been done
                    checkBoundary = True
                    Exit Function
                End If
            Next lp
        End If

    End Function


    ' finds the comment tokens in a word and colors the comments,
    ' calls itself for the rest of the word
    Private Function checkComment(ByRef e As String, ByVal lastword As Boolean, ByVal pos As Integer) As Boolean
        Dim token As String
        Dim inComment As Boolean
        Dim tokenPos As Integer, otherPos As Integer

        Select Case mCommentState
            Case 0  ' no comment
                ' Outside a comment, the token chosen is whichever occurs first from pos. Inside
                ' one, only the token that opened it is searched, so the other token is plain text
                ' there.
                tokenPos = 0
                otherPos = 0

                If Not (mCOMMENT_TOKEN_R = "") Then tokenPos = InStr(pos, e, mCOMMENT_TOKEN_R, CompareMethod.Binary)
                If Not (mCOMMENT_TOKEN = "") Then otherPos = InStr(pos, e, mCOMMENT_TOKEN, CompareMethod.Binary)
                If (tokenPos = 0) And (otherPos = 0) Then
                    GoTo the_end_out
                End If
                If (otherPos = 0) Or (((Not (tokenPos = 0))) And (tokenPos < otherPos)) Then token = mCOMMENT_TOKEN_R

                If ((Not (otherPos = 0)) And (otherPos < tokenPos)) Or (tokenPos = 0) Then token = mCOMMENT_TOKEN

            Case 1 'start in first comment
                token = mCOMMENT_TOKEN_R

            Case 2 'start in second comment
                token = mCOMMENT_TOKEN

        End Select

        ' search from the position
        tokenPos = InStr(pos, e, token, CompareMethod.Binary)
        ' token found, is it part of a URL
        If Not (mUrlStart = "") Then
            ' A token that starts right after mUrlStart is not treated as a comment. It is swapped
            ' for its resource and the search resumes one position later. For example, mUrlStart
            ' at 5 with length 5 matches a token at 10, because 5 = 10 - 5.
            If tokenPos > 1 Then
                otherPos = InStr(pos, e, mUrlStart, CompareMethod.Binary)
                If Not (otherPos = 0) And (otherPos = (tokenPos - Len(mUrlStart))) Then

                    If token = mCOMMENT_TOKEN_R Then
                        e = Replace(e, token, ResourceStrings.GetString(5498), 1, 1, CompareMethod.Binary)
                    Else
                        e = Replace(e, token, ResourceStrings.GetString(5504), 1, 1, CompareMethod.Binary)
                    End If
                    inComment = True
                    checkComment(e, lastword, tokenPos + 1)
                    GoTo the_end_out

                End If
            End If
        End If

        If Not (tokenPos = 0) Then
            inComment = True
            If token = mCOMMENT_TOKEN_R Then
                If mCommentState = 0 Then
                    ' Only the first remaining occurrence is replaced, and it becomes resource
                    ' 5498, so the recursive call cannot find it again. Opening puts the comment
                    ' head before it; closing puts the tail after it.
                    e = Replace(e, token, mCommentHeadRTF & ResourceStrings.GetString(5498), 1, 1, CompareMethod.Binary)
                    mCommentState = 1
                Else
                    e = Replace(e, token, ResourceStrings.GetString(5498) & mCommentTailRTF, 1, 1, CompareMethod.Binary)
                    mCommentState = 0
                End If
            Else
                If mCommentState = 0 Then
                    e = Replace(e, token, mCommentHeadRTF & ResourceStrings.GetString(5504), 1, 1, CompareMethod.Binary)
                    mCommentState = 2
                Else
                    e = Replace(e, token, ResourceStrings.GetString(5504) & mCommentTailRTF, 1, 1, CompareMethod.Binary)
                    mCommentState = 0
                End If
            End If
            ' Searching again from tokenPos handles a further token in the same word, such as the
            ' closing token of a comment opened here.
            checkComment(e, lastword, tokenPos)
        Else
            ' With single-line comments, a comment still open at the last word of a piece is
            ' closed there with the tail. With multiline comments, the state carries into the next
            ' piece.
            If lastword And Not mMULTILINE_COMMENTS And Not (mCommentState = 0) Then
                e = e & mCommentTailRTF
                mCommentState = 0
            End If
        End If

the_end_out:
        checkComment = inComment

    End Function

End Class
