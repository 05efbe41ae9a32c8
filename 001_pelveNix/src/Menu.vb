''' <summary>
''' Collects menu rows in a two-dimensional string array and renders them as one HTML string: a
''' style sheet, a client script and a table for a sliding accordion menu. AddParent and AddChild
''' append rows holding kind, label, link, height override and child flag. HTML walks those rows in
''' order and writes markup fragments into numbered slots of p_FullArray, which are then joined. The
''' public fields for size, speed, styles and images are read only while HTML runs, so they must be
''' set before calling it. HTML treats row 0 as a parent whatever its kind, so the first row added
''' should be a parent.
''' </summary>
Public Class Menu
    ''' <summary>
    ''' Id of the child box that starts open, or empty when none does; HTML sets it while walking
    ''' the rows, and GetScript embeds it afterwards.
    ''' </summary>
    Dim strInitiallyOpenSub As String
    ''' <summary>
    ''' Written into the style rules and inline styles as a bare number without a unit.
    ''' </summary>
    Public Width As Integer
    ''' <summary>
    ''' Default open height of a child box; a parent row's column 3 value overrides it for that
    ''' parent.
    ''' </summary>
    Public SubHeight As Integer
    ''' <summary>
    ''' Becomes the setInterval delay of the open and close animation.
    ''' </summary>
    Public Speed_TimeInterval As Integer
    ''' <summary>
    ''' Pixels added or removed per animation tick; with the defaults of 100 and 5, opening a box
    ''' takes about twenty ticks.
    ''' </summary>
    Public Speed_Step As Integer
    ''' <summary>
    ''' Sent to the script as a boolean literal; when False, clicking a box that is already open
    ''' stops the timer and leaves the box open.
    ''' </summary>
    Public CanClose As Boolean
    ''' <summary>
    ''' 1-based position counted over every row, parents and children alike; a value that matches no
    ''' position selects nothing.
    ''' </summary>
    Public SelectedIndex As Integer
    ''' <summary>
    ''' When True, every link gets an sm parameter holding the row's position, so the next page can
    ''' pass it back as SelectedIndex.
    ''' </summary>
    Public AutoIndex As Boolean
    Public URLTarget As String
    ''' <summary>
    ''' Declaration lists are inserted into the class rules as they are; when a parent or child
    ''' style equals its hover style and the images also match, HTML emits no hover handlers.
    ''' </summary>
    Public Style_ParentOver As String
    Public Style_Parent As String
    Public Style_ParentSelected As String
    Public Style_Border As String
    Public Style_ChildrenBox As String
    Public Style_ChildOver As String
    Public Style_Child As String
    Public Style_ChildSelected As String
    ''' <summary>
    ''' New leaves the three parent images unset, and VB compares an unset string as equal to "", so
    ''' by default no parent image is rendered and the parent image pair counts as equal.
    ''' </summary>
    Public Image_Parent As String
    Public Image_ParentOver As String
    Public Image_ParentSelected As String
    Public Image_Child As String
    Public Image_ChildOver As String
    Public Image_ChildSelected As String
    ''' <summary>
    ''' Columns are fields and the second index is the row: 0 kind ("1" parent, "2" child), 1
    ''' escaped label, 2 link, 3 height override, 4 child flag. Rows sit in the last dimension
    ''' because ReDim Preserve can resize only that one.
    ''' </summary>
    Private p_DataArray As String(,)
    ''' <summary>
    ''' Number of rows added so far, which is also the index the next row is written to.
    ''' </summary>
    Dim p_LastElement As Long
    ''' <summary>
    ''' Current upper row bound of p_DataArray; the array holds one row more than this, and growth
    ''' happens only when the next free index reaches it.
    ''' </summary>
    Dim p_CountArray As Long
    ''' <summary>
    ''' Output fragments addressed by slot; HTML fills it and then joins it.
    ''' </summary>
    Dim p_FullArray() As String
    ''' <summary>
    ''' Four-digit number appended to every class, element id and script name this menu emits.
    ''' </summary>
    Dim numSuffix As Long
    ''' <summary>
    ''' When it equals "show", HTML closes the table with an extra notice row; New sets it empty.
    ''' </summary>
    Dim p_LastIndex As String

    ''' <summary>
    ''' Every class name ends in numSuffix to match the names the markup and script use. Style values
    ''' are inserted verbatim, each followed by ";", and the defaults are declaration lists without
    ''' a trailing semicolon. Width is written as a bare number with no unit.
    ''' </summary>
    Private Function GetHead() As String
        ' Sixteen slots, of which only 0 to 9 are filled; Join writes the unset ones as empty
        ' text.
        Dim arr(15) As String
        ' Comment banner padded with blank lines; the same banner is repeated as the last slot of
        ' HTML.
        arr(0) = vbCrLf & vbCrLf & vbCrLf & vbCrLf & "<!-- obout ASP Slide Menu Component   http://www.vendor.example -->" & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        arr(1) = "<style type=text/css>" & vbCrLf & "<!--" & vbCrLf
        ' The hover class differs from the plain parent class only in its style list; SMcs swaps
        ' an element's className between the two on mouseover and mouseout.
        arr(2) = ".SM_po" & numSuffix & " {width:" & Width & "; position:relative; top:0;border-top:" & Style_Border & "; " & Style_ParentOver & ";}" & vbCrLf
        arr(3) = ".SM_p" & numSuffix & " {width:" & Width & "; position:relative; top:0;border-top:" & Style_Border & "; " & Style_Parent & ";}" & vbCrLf
        arr(4) = ".SM_co" & numSuffix & " {width:" & Width & "; border-top:" & Style_Border & "; " & Style_ChildOver & ";}" & vbCrLf
        arr(5) = ".SM_c" & numSuffix & " {width:" & Width & "; border-top:" & Style_Border & "; " & Style_Child & ";}" & vbCrLf
        arr(6) = ".SM_cb" & numSuffix & " {" & Style_ChildrenBox & ";}" & vbCrLf
        arr(7) = ".SM_ps" & numSuffix & " {width:" & Width & "; position:relative; top:0;border-top:" & Style_Border & "; " & Style_ParentSelected & ";}" & vbCrLf
        arr(8) = ".SM_cs" & numSuffix & " {width:" & Width & "; border-top:" & Style_Border & "; " & Style_ChildSelected & ";}" & vbCrLf
        ' Empty full-width spacer whose top border closes each parent's box; it is emitted before
        ' every later parent and once after the last row.
        arr(9) = ".SMEmptyDiv" & numSuffix & " {overflow:hidden; width:100%; border-top:" & Style_Border & ";} " & vbCrLf & "-->" & "</style>"
        GetHead = Join(arr, "")
    End Function

    ''' <summary>
    ''' Builds the whole menu. Slot 0 holds the style sheet, slot 1 the script, slot 2 the table
    ''' opening, slots 3 to 18 the first parent, and slots from 19 on each later row in turn. It
    ''' records which slots hold the current parent's class, hover, image and box, so that a
    ''' selected child can rewrite them after they were written.
    ''' </summary>
    Public Function HTML() As String
        ' lngParentId holds the id number of the current parent, and m holds that of the current
        ' child.
        Dim i, m, lngParentId, lngPosition As Long
        Dim lngParentBoxSlot As Long
        ' Preset to the first parent's box slot, so a selected child under the first parent can
        ' reopen that box.
        lngParentBoxSlot = 18
        lngPosition = 1
        Dim lastParentIndex As Long = 0
        Dim lngParentClassSlot As Long
        ' This stays 0 only when the first parent itself is selected; in that case no child can
        ' match SelectedIndex, so slot 0 is never overwritten through it.
        lngParentClassSlot = 0
        Dim lngParentHoverSlot As Long
        Dim lngParentImageSlot As Long
        Dim lngSlot As Long
        ' The first parent's id number is 1; later parents use a slot index of 20 or more, so
        ' their ids never clash with it.
        lngParentId = 1
        ' Slots are addressed by fixed or running indexes, and many stay unset. Join writes unset
        ' slots as empty text, so the gaps add nothing to the output. The size comes from the
        ' capacity p_CountArray, not the item count: a linked parent with hover handlers fills
        ' 15 slots, and the default of 10 gives slots 0 to 180.
        ReDim p_FullArray(p_CountArray * 15 + 30)

        p_FullArray(0) = GetHead()
        p_FullArray(2) = "<table border=0 cellspacing=0 cellpadding=0 style=""border-left:" & Style_Border & "; border-right:" & Style_Border & "; border-bottom:" & Style_Border & ";""><tr><td>"

        ' A parent with a link wraps its whole heading div in an anchor; slot 3 leaves the href
        ' attribute open for slot 4 to finish.
        If p_DataArray(2, 0) <> "" Then
            p_FullArray(3) = "<a href=""" & p_DataArray(2, 0) & ""
            If AutoIndex Then
                ' InStr returns 0 when the link has no "?": "page.aspx" becomes "page.aspx?sm=1",
                ' and "page.aspx?a=2" becomes "page.aspx?a=2&sm=1".
                If InStr(1, p_DataArray(2, 0), "?") = 0 Then
                    p_FullArray(4) = "?sm=1"""
                Else
                    p_FullArray(4) = "&sm=1"""
                End If
            Else
                p_FullArray(4) = """"
            End If

            If URLTarget <> "" Then
                p_FullArray(5) = " target=""" & URLTarget & """>"
            Else
                p_FullArray(5) = ">"
            End If
        End If
        ' Element ids are "SM", the suffix and the id number; the box appends "Sub" and the image
        ' appends "I".
        p_FullArray(6) = "<div id=""SM" & numSuffix & "1"""

        If lngPosition = SelectedIndex Then
            p_FullArray(7) = " class=""SM_ps" & numSuffix & """ "
        Else
            p_FullArray(7) = " class=""SM_p" & numSuffix & """ "
            ' The class slot is recorded only for an unselected parent, the only case in which a
            ' child may later restyle it.
            lngParentClassSlot = 7
        End If
        ' With no height override, SMpoc opens the box to SubHeight; otherwise SMpoc2 gets the
        ' column 3 value inserted as a raw script argument.
        If p_DataArray(3, 0) = "" Then
            p_FullArray(8) = "onclick='SMpoc" & numSuffix & "(""SM" & numSuffix & "1Sub"")' "
        Else
            p_FullArray(8) = "onclick='SMpoc2" & numSuffix & "(""SM" & numSuffix & "1Sub"", " & p_DataArray(3, 0) & ")' "
        End If

        If lngPosition <> SelectedIndex Then
            lngParentHoverSlot = 9
            ' Equal styles and images mean hovering would change nothing, so the tag is closed
            ' with no handlers and slot 10 stays empty.
            If Style_Parent = Style_ParentOver And Image_Parent = Image_ParentOver Then
                p_FullArray(9) = ">"
            Else
                ' The hover handlers take two slots, 9 and 10, and the second one closes the tag;
                ' every branch ends the opening div with ">".
                p_FullArray(9) = "onmouseover='SMcs" & numSuffix & "(this, ""SM_po" & numSuffix & """, """ & Image_ParentOver & """)' "
                p_FullArray(10) = "onmouseout='SMcs" & numSuffix & "(this, ""SM_p" & numSuffix & """, """ & Image_Parent & """)'>"
            End If
        Else
            p_FullArray(9) = ">"
        End If

        ' Slots 11 to 13 are never written and join as nothing.
        lngParentImageSlot = 14

        If lngPosition = SelectedIndex Then
            If Image_ParentSelected <> "" Then
                ' The image id is the parent id plus "I", which is how SMcs finds the image to
                ' swap on hover.
                p_FullArray(14) = "<img id=""SM" & numSuffix & "1I"" src=""" & Image_ParentSelected & """ border=""0"">"
            End If
        Else
            If Image_Parent <> "" Then
                p_FullArray(14) = "<img id=""SM" & numSuffix & "1I"" src=""" & Image_Parent & """ border=""0"">"
            End If
        End If
        ' For the first parent, the label and the closing div share one slot; in the loop they
        ' take two.
        p_FullArray(15) = p_DataArray(1, 0) & "</div>"

        If p_DataArray(2, 0) <> "" Then
            p_FullArray(16) = "</a>"
        End If
        p_FullArray(17) = "<div id=""SM" & numSuffix & "1Sub"""
        ' Boxes start collapsed, with height 0 and display none; the script grows them from there
        ' when clicked.
        p_FullArray(18) = " style=""width:" & Width & "; height:0; display:none; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"

        ' A selected parent renders its box open only when it has no link. strInitiallyOpenSub
        ' tells the script which box starts open.
        If lngPosition = SelectedIndex And p_DataArray(2, 0) = "" Then
            If p_DataArray(3, 0) = "" Then
                ' Opens to the same height that SMpoc would animate to, so a later click treats
                ' this box as fully open.
                p_FullArray(18) = " style=""width:" & Width & "; height:" & SubHeight & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
            Else
                p_FullArray(18) = " style=""width:" & Width & "; height:" & p_DataArray(3, 0) & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
            End If

            strInitiallyOpenSub = "SM" & numSuffix & "1Sub"
        End If

        ' The running slot counter starts right after the fixed slots of the first parent.
        lngSlot = 19

        ' Row 0 has already been rendered; the loop covers rows 1 to p_LastElement - 1 and does
        ' not run when only one row exists.
        For i = 1 To p_LastElement - 1
            ' Only kind "1" is a parent; every other row is rendered as a child of the latest
            ' parent above it.
            If p_DataArray(0, i) = "1" Then
                lngPosition = lngPosition + 1
                lastParentIndex = i
                ' The first closing div ends the spacer and the second ends the previous parent's
                ' box, before a new table row opens.
                p_FullArray(lngSlot) = "<div class=""SMEmptyDiv" & numSuffix & """></div></div></td></tr><tr><td>"

                lngSlot = lngSlot + 1
                ' Link slots are taken only when a link exists, so the slot positions of later
                ' fragments shift by three per linked parent.
                If p_DataArray(2, i) <> "" Then
                    p_FullArray(lngSlot) = "<a href=""" & p_DataArray(2, i) & ""

                    lngSlot = lngSlot + 1

                    If AutoIndex Then
                        If InStr(1, p_DataArray(2, i), "?") = 0 Then
                            ' Parents carry their 1-based position; inside the loop lngPosition
                            ' always equals i + 1.
                            p_FullArray(lngSlot) = "?sm=" & i + 1 & """"
                        Else
                            p_FullArray(lngSlot) = "&sm=" & i + 1 & """"
                        End If
                    Else
                        p_FullArray(lngSlot) = """"
                    End If

                    lngSlot = lngSlot + 1

                    If URLTarget <> "" Then
                        p_FullArray(lngSlot) = " target=""" & URLTarget & """>"
                    Else
                        p_FullArray(lngSlot) = ">"
                    End If
                End If
                lngSlot = lngSlot + 1
                ' The parent's id number is the slot index of its opening div. Example: an
                ' unlinked second parent right after a childless first parent gets the separator
                ' at slot 19 and its div at 20, so it is "SM<suffix>20" with box
                ' "SM<suffix>20Sub".
                lngParentId = lngSlot
                p_FullArray(lngSlot) = "<div id=""SM" & numSuffix & lngSlot & """"

                lngSlot = lngSlot + 1

                ' Because lngPosition equals i + 1 here, this is the same test as the one used
                ' further down.
                If i + 1 = SelectedIndex Then
                    ' The class slot is recorded in both branches; only the unselected case can be
                    ' rewritten by a selected child.
                    lngParentClassSlot = lngSlot
                    p_FullArray(lngSlot) = " class=""SM_ps" & numSuffix & """ "
                Else
                    lngParentClassSlot = lngSlot
                    p_FullArray(lngSlot) = " class=""SM_p" & numSuffix & """ "
                End If
                lngSlot = lngSlot + 1
                If p_DataArray(3, i) = "" Then
                    p_FullArray(lngSlot) = "onclick='SMpoc" & numSuffix & "(""SM" & numSuffix & lngParentId & "Sub"")' "
                Else
                    p_FullArray(lngSlot) = "onclick='SMpoc2" & numSuffix & "(""SM" & numSuffix & lngParentId & "Sub"", " & p_DataArray(3, i) & ")' "
                End If

                lngSlot = lngSlot + 1

                ' For a selected parent the hover slot keeps the previous parent's value, which is
                ' harmless because no child of a selected parent can also be selected.
                If lngPosition <> SelectedIndex Then
                    lngParentHoverSlot = lngSlot

                    If Style_Parent = Style_ParentOver And Image_Parent = Image_ParentOver Then
                        p_FullArray(lngSlot) = ">"
                    Else
                        p_FullArray(lngSlot) = "onmouseover='SMcs" & numSuffix & "(this, ""SM_po" & numSuffix & """, """ & Image_ParentOver & """)' "
                        ' A second slot is consumed only here; in the other branches the slot
                        ' after the hover slot is the image slot.
                        lngSlot = lngSlot + 1
                        p_FullArray(lngSlot) = "onmouseout='SMcs" & numSuffix & "(this, ""SM_p" & numSuffix & """, """ & Image_Parent & """)'>"
                    End If
                Else
                    p_FullArray(lngSlot) = ">"
                End If
                lngSlot = lngSlot + 1

                ' The image slot is recorded even when no image is written, because a selected
                ' child may fill it later.
                lngParentImageSlot = lngSlot

                If lngPosition = SelectedIndex Then
                    If Image_ParentSelected <> "" Then
                        p_FullArray(lngSlot) = "<img id=""SM" & numSuffix & lngParentId & "I"" src=""" & Image_ParentSelected & """ border=""0"">"
                    End If
                Else
                    If Image_Parent <> "" Then
                        p_FullArray(lngSlot) = "<img id=""SM" & numSuffix & lngParentId & "I"" src=""" & Image_Parent & """ border=""0"">"
                    End If
                End If
                lngSlot = lngSlot + 1
                ' The label is already HTML-escaped by AddParent or AddChild.
                p_FullArray(lngSlot) = p_DataArray(1, i)
                lngSlot = lngSlot + 1
                p_FullArray(lngSlot) = "</div>"

                If p_DataArray(2, i) <> "" Then
                    lngSlot = lngSlot + 1
                    p_FullArray(lngSlot) = "</a>"
                End If

                lngSlot = lngSlot + 1
                p_FullArray(lngSlot) = "<div id=""SM" & numSuffix & lngParentId & "Sub"""
                lngSlot = lngSlot + 1

                ' The box slot is recorded so a later selected child can replace the collapsed
                ' style with an open one.
                lngParentBoxSlot = lngSlot

                p_FullArray(lngSlot) = " style=""width:" & Width & "; height:0; display:none; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"

                ' A selected parent in the loop is opened even when it has a link, unlike the
                ' first parent above.
                If lngPosition = SelectedIndex Then
                    If p_DataArray(3, i) = "" Then
                        p_FullArray(lngParentBoxSlot) = " style=""width:" & Width & "; height:" & SubHeight & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
                    Else
                        p_FullArray(lngParentBoxSlot) = " style=""width:" & Width & "; height:" & p_DataArray(3, i) & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
                    End If

                    strInitiallyOpenSub = "SM" & numSuffix & lngParentId & "Sub"
                End If
            Else
                ' The child's id number is the slot index where its markup starts. Without a link
                ' slot m stays empty and the div lands at m + 1, but m still names the child.
                m = lngSlot
                ' Children count toward positions as well. Example: parent, child, child, parent
                ' gives positions 1 to 4, so SelectedIndex 3 selects the second child and its link
                ' carries sm=3.
                lngPosition = lngPosition + 1

                If p_DataArray(2, i) <> "" Then
                    p_FullArray(lngSlot) = "<a href=""" & p_DataArray(2, i) & ""

                    lngSlot = lngSlot + 1
                    If AutoIndex Then
                        If InStr(1, p_DataArray(2, i), "?") = 0 Then
                            p_FullArray(lngSlot) = "?sm=" & lngPosition & """"
                        Else
                            p_FullArray(lngSlot) = "&sm=" & lngPosition & """"
                        End If
                    Else
                        p_FullArray(lngSlot) = """"
                    End If

                    lngSlot = lngSlot + 1
                    If URLTarget <> "" Then
                        p_FullArray(lngSlot) = " target=""" & URLTarget & """>"
                    Else
                        p_FullArray(lngSlot) = ">"
                    End If
                End If

                lngSlot = lngSlot + 1
                ' Child ids use the pattern "SM<suffix><m>Sub<m>", built from the child's own slot
                ' and not the parent's id.
                p_FullArray(lngSlot) = "<div id=""SM" & numSuffix & m & "Sub" & m & """"
                lngSlot = lngSlot + 1

                ' A selected child reaches back into its parent's slots recorded earlier
                ' (lngParentClassSlot, lngParentHoverSlot, lngParentImageSlot, lngParentBoxSlot).
                ' It uses them to restyle that parent as selected, drop its hover handlers and
                ' render its box open. This happens only when that parent has no link.
                If lngPosition = SelectedIndex And p_DataArray(2, lastParentIndex) = "" Then
                    ' The child's class attribute ends without a space because the next slot
                    ' starts with one.
                    p_FullArray(lngSlot) = " class=""SM_cs" & numSuffix & """"
                    p_FullArray(lngParentClassSlot) = " class=""SM_ps" & numSuffix & """ "
                    ' The hover handlers are removed so that mouseout cannot restore the plain
                    ' class on the parent now shown as selected.
                    p_FullArray(lngParentHoverSlot) = ">"
                    ' When the parent used a single hover slot, the next slot is its image slot,
                    ' so this blanks the image before the next step may refill it with the
                    ' selected image.
                    p_FullArray(lngParentHoverSlot + 1) = ""
                    If Image_ParentSelected <> "" Then
                        p_FullArray(lngParentImageSlot) = "<img src=""" & Image_ParentSelected & """>"
                    End If

                    If p_DataArray(3, lastParentIndex) = "" Then
                        p_FullArray(lngParentBoxSlot) = " style=""width:" & Width & "; height:" & SubHeight & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
                    Else
                        p_FullArray(lngParentBoxSlot) = " style=""width:" & Width & "; height:" & p_DataArray(3, lastParentIndex) & "; display:block; position:relative; top:0; overflow:hidden;"" class=""SM_cb" & numSuffix & """>"
                    End If
                    ' lngParentId still holds the id of the latest parent, whose box this child
                    ' sits in.
                    strInitiallyOpenSub = "SM" & numSuffix & lngParentId & "Sub"
                Else
                    p_FullArray(lngSlot) = " class=""SM_c" & numSuffix & """"
                End If
                lngSlot = lngSlot + 1
                ' A selected child gets no handlers, so its selected class survives mouse
                ' movement.
                If lngPosition <> SelectedIndex Then
                    If Style_Child = Style_ChildOver And Image_Child = Image_ChildOver Then
                        p_FullArray(lngSlot) = ">"
                    ElseIf CBool(p_DataArray(4, i)) Then
                        p_FullArray(lngSlot) = " onmouseover='SMcs" & numSuffix & "(this, ""SM_co" & numSuffix & """, """ & Image_ChildOver & """)' "
                        lngSlot = lngSlot + 1
                        p_FullArray(lngSlot) = "onmouseout='SMcs" & numSuffix & "(this, ""SM_c" & numSuffix & """, """ & Image_Child & """)'>"
                    Else
                        ' An empty image argument makes SMcs change only the class.
                        p_FullArray(lngSlot) = " onmouseover='SMcs" & numSuffix & "(this, ""SM_co" & numSuffix & """, """")' "
                        lngSlot = lngSlot + 1
                        p_FullArray(lngSlot) = "onmouseout='SMcs" & numSuffix & "(this, ""SM_c" & numSuffix & """, """")'>"
                    End If
                Else
                    p_FullArray(lngSlot) = ">"
                End If
                lngSlot = lngSlot + 1

                If CBool(p_DataArray(4, i)) Then
                    If lngPosition = SelectedIndex Then
                        If Image_ChildSelected <> "" Then
                            ' The image id is the child's div id plus "I", matching SMcs's lookup
                            ' of this.id + "I".
                            p_FullArray(lngSlot) = "<img id=""SM" & numSuffix & m & "Sub" & m & "I"" src=""" & Image_ChildSelected & """ border=""0"">"
                        End If
                    Else

                        If Image_Child <> "" Then
                            p_FullArray(lngSlot) = "<img id=""SM" & numSuffix & m & "Sub" & m & "I"" src=""" & Image_Child & """ border=""0"">"
                        End If
                    End If
                End If

                lngSlot = lngSlot + 1
                p_FullArray(lngSlot) = p_DataArray(1, i)
                lngSlot = lngSlot + 1
                p_FullArray(lngSlot) = "</div>"
                If p_DataArray(2, i) <> "" Then
                    lngSlot = lngSlot + 1
                    p_FullArray(lngSlot) = "</a>"
                End If
            End If
            ' Advances once after each row, so every row starts on a fresh slot.
            lngSlot = lngSlot + 1
        Next i
        ' Closes the last parent's box with the final spacer and ends the last table row.
        p_FullArray(lngSlot) = "<div class=""SMEmptyDiv" & numSuffix & """></div></div></td></tr>"
        lngSlot = lngSlot + 1
        If p_LastIndex = "show" Then
            ' Variant ending that adds a bordered notice row before closing the table.
            p_FullArray(lngSlot) = "<tr><td><a href=""http://www.vendor.example""><div style=""border-top:" & Style_Border & "; width:" & Width & "; text-decoration:none; color:6080a0; font:bold 10px verdana; cursor:hand;""><center>FREE version is limited to 5 lines and 4 sublines. Click for more info.</center></div></a></td></tr></table>"
            lngSlot = lngSlot + 1

        Else
            p_FullArray(lngSlot) = "</table>"
        End If
        ' The script is built after the loop because it embeds strInitiallyOpenSub, which the
        ' loop sets. It goes into slot 1, so it still lands between the style sheet in slot 0 and
        ' the table in slot 2.
        p_FullArray(1) = Me.GetScript()
        ' The closing banner takes the slot after the table's closing tag.
        lngSlot = lngSlot + 1

        p_FullArray(lngSlot) = vbCrLf & vbCrLf & vbCrLf & vbCrLf & "<!-- obout ASP Slide Menu Component   http://www.vendor.example -->" & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        ' Every slot up to the final banner is joined in index order, and unset slots contribute
        ' nothing.
        HTML = Join(p_FullArray, "")
    End Function

    ''' <summary>
    ''' Only &lt; and &gt; in the label are replaced with entities; the link and the third argument
    ''' are stored as given. The third argument goes into column 3, which HTML uses as the box's
    ''' open height and as the SMpoc2 argument.
    ''' </summary>
    Public Sub AddParent(ByVal Label_Par As Object, Optional ByVal Link As Object = "", Optional ByVal TargetFrame As Object = "")
        Label_Par = Replace(CStr(Label_Par), "<", "&lt;")
        Label_Par = Replace(CStr(Label_Par), ">", "&gt;")
        ' Grows by ten rows when the next free index reaches the bound. Example: with
        ' p_LastElement = 10 and p_CountArray = 10, the array becomes (5, 20), the bound becomes
        ' 20, and row 10 is then written.
        If p_LastElement = p_CountArray Then
            ReDim Preserve p_DataArray(5, p_CountArray + 10)
            p_CountArray = p_CountArray + 10
        End If
        p_DataArray(0, p_LastElement) = "1"
        p_DataArray(1, p_LastElement) = CStr(Label_Par)
        ' A database null link is stored as empty, which HTML treats as "no anchor".
        If IsDBNull(Link) Then
            p_DataArray(2, p_LastElement) = ""
        Else
            p_DataArray(2, p_LastElement) = CStr(Link)
        End If
        p_DataArray(3, p_LastElement) = CStr(TargetFrame)
        ' An empty child flag marks the row as a parent.
        p_DataArray(4, p_LastElement) = ""
        p_LastElement = p_LastElement + 1
    End Sub

    ''' <summary>
    ''' A child belongs to the most recent parent added before it; rows are never reordered.
    ''' </summary>
    Public Sub AddChild(ByVal Label_Par As Object, ByVal Link As Object)
        Label_Par = Replace(CStr(Label_Par), "<", "&lt;")
        Label_Par = Replace(CStr(Label_Par), ">", "&gt;")
        If p_LastElement = p_CountArray Then
            ReDim Preserve p_DataArray(5, p_CountArray + 10)
            p_CountArray = p_CountArray + 10
        End If
        p_DataArray(0, p_LastElement) = "2"
        p_DataArray(1, p_LastElement) = CStr(Label_Par)
        If IsDBNull(Link) Then
            p_DataArray(2, p_LastElement) = ""
        Else
            p_DataArray(2, p_LastElement) = CStr(Link)
        End If
        ' Children have no height override; column 3 is read only for parent rows.
        p_DataArray(3, p_LastElement) = ""
        ' Read by HTML with CBool, so it must be text that converts to a boolean.
        p_DataArray(4, p_LastElement) = "True"
        p_LastElement = p_LastElement + 1
    End Sub

    Public Sub New()
        ReDim Me.p_DataArray(3, 10)
        p_LastIndex = ""
        strInitiallyOpenSub = ""
        SubHeight = 100
        Speed_TimeInterval = 1
        Speed_Step = 5
        Width = 100
        CanClose = False
        ' Six columns with rows 0 to 10; p_CountArray below records 10 as the bound.
        ReDim p_DataArray(5, 10)
        p_LastElement = 0
        p_CountArray = 10
        ' Positions start at 1, so -2 selects nothing by default.
        SelectedIndex = -2
        AutoIndex = True
        Style_Parent = "text-decoration:none; text-indent:8; font:bold 12px arial; color:555555; cursor:hand"
        Style_ParentOver = "text-decoration:none; text-indent:8; font:bold 12px arial; color:000000; cursor:hand"
        Style_Child = "text-decoration:none; text-indent:10; color:6080a0; font:bold 10px verdana; cursor:hand"
        Style_ChildOver = "text-decoration:none; text-indent:10; color:6080a0; font:bold 10px verdana; cursor:hand"
        Style_ChildrenBox = ""
        Style_ParentSelected = "text-decoration:none; text-indent:8; font:bold 12px arial; color:000000; cursor:hand"
        Style_ChildSelected = "text-decoration:none; text-indent:10; color:6080a0; font:bold 10px verdana; cursor:hand; background-color:efefef"
        Style_Border = "1px solid #cccccc"
        Image_Child = "smi/arrow_blank.gif"
        Image_ChildOver = "smi/arrow_red.gif"
        Image_ChildSelected = "smi/arrow_blue.gif"

        ' Seeds Rnd from the system timer, so separate instances get different suffixes.
        Randomize()

        ' A random four-digit suffix keeps the names of two menus on one page apart; the fixed
        ' width keeps SMpoc2 of one menu from meeting SMpoc of another.
        numSuffix = Int(Rnd() * 9000) + 1000
    End Sub

    ''' <summary>
    ''' Builds the client script; every variable and function name ends in numSuffix. Pieces
    ''' are joined with no line breaks, so everything after the opening comment marker is a single
    ''' line. Each statement must therefore end with a semicolon or brace, and a // comment would
    ''' swallow the rest of the script.
    ''' </summary>
    Private Function GetScript() As String
        ' Slots are indexed sparsely; the unset ones join as empty text.
        Dim arr(155) As String

        arr(1) = "<SCRIPT ID=clientEventHandlersJS LANGUAGE=javascript>"
        arr(2) = "<!--" & vbCrLf
        ' Carries the id that HTML chose, so the first click knows which box is already open.
        arr(3) = " var SMinitiallyOpenSub" & numSuffix & " = """ & strInitiallyOpenSub & """;"
        arr(4) = " var SMheightToOpen" & numSuffix & " = " & SubHeight & ";"
        arr(5) = " var SMspeed" & numSuffix & " = " & Speed_TimeInterval & ";"
        arr(6) = " var SMstep" & numSuffix & " = " & Speed_Step & ";"
        ' CStr(True) gives "True", and lowering it gives a valid script literal.
        arr(7) = " var SMableToCloseSub" & numSuffix & " = " & LCase(CStr(CanClose)) & ";"
        arr(8) = " var SMobjOpen" & numSuffix & " = null;"
        arr(9) = " var SMobj" & numSuffix & " = null;"
        arr(10) = " var SMtimer" & numSuffix & " = null;"
        arr(11) = " var SMopening" & numSuffix & " = false;"
        arr(12) = " var SMisWorking" & numSuffix & " = false;"
        arr(13) = " var SMtmpNeedOpen" & numSuffix & " = 0;"
        arr(14) = " var SMtmpNeedClose" & numSuffix & " = 0;"
        arr(15) = " var SMToOpen" & numSuffix & " = -1;"
        ' Ignores clicks while an animation runs. The first call turns the initially open box into
        ' the tracked open box and then clears the name, so this happens only once.
        arr(24) = " function SMpoc" & numSuffix & "(SMsubName) {"
        arr(25) = " SMToOpen" & numSuffix & " = parseInt(SMheightToOpen" & numSuffix & ");"
        arr(26) = " if(SMisWorking" & numSuffix & " == false) {"
        arr(27) = " SMobj" & numSuffix & " = document.getElementById(SMsubName);"
        arr(28) = " if(SMinitiallyOpenSub" & numSuffix & " != """") {"
        arr(29) = " SMobjOpen" & numSuffix & " = document.getElementById(SMinitiallyOpenSub" & numSuffix & ");"
        arr(30) = " SMinitiallyOpenSub" & numSuffix & " = """";"
        arr(31) = " }"
        arr(32) = " if(SMobjOpen" & numSuffix & " != null) {"
        arr(33) = " SMtmpNeedClose" & numSuffix & " = parseInt(SMobjOpen" & numSuffix & ".style.height);"
        arr(34) = " }"
        ' The string is evaluated on each tick, calling SMda every SMspeed milliseconds until one
        ' of the step functions clears the timer.
        arr(35) = " SMtimer" & numSuffix & " = window.setInterval(""SMda" & numSuffix & "()"", SMspeed" & numSuffix & ");"
        arr(36) = " }"
        arr(37) = " }"
        ' Same as SMpoc, except that the target height comes from the argument instead of
        ' SMheightToOpen.
        arr(38) = " function SMpoc2" & numSuffix & "(SMsubName, toOpen) {"
        arr(39) = " SMToOpen" & numSuffix & " = parseInt(toOpen);"
        arr(40) = " if(SMisWorking" & numSuffix & " == false) {"
        arr(41) = " SMobj" & numSuffix & " = document.getElementById(SMsubName);"
        arr(42) = " if(SMinitiallyOpenSub" & numSuffix & " != """") {"
        arr(43) = " SMobjOpen" & numSuffix & " = document.getElementById(SMinitiallyOpenSub" & numSuffix & ");"
        arr(44) = " SMinitiallyOpenSub" & numSuffix & " = """";"
        arr(45) = " }"
        arr(46) = " if(SMobjOpen" & numSuffix & " != null) {"
        arr(47) = " SMtmpNeedClose" & numSuffix & " = parseInt(SMobjOpen" & numSuffix & ".style.height);"
        arr(48) = " }"
        arr(49) = " SMtimer" & numSuffix & " = window.setInterval(""SMda" & numSuffix & "()"", SMspeed" & numSuffix & ");"
        arr(50) = " }"
        arr(51) = " }"
        ' Chooses the action on each tick: open when nothing is open, close or stop when the
        ' clicked box is the open one, and otherwise open the new box while closing the old one.
        arr(52) = " function SMda" & numSuffix & "() {"
        arr(53) = " if(SMobjOpen" & numSuffix & " == null) {"
        arr(54) = " SMoo" & numSuffix & "();"
        arr(55) = " }"
        arr(56) = " else if(SMobjOpen" & numSuffix & " == SMobj" & numSuffix & ") {"
        arr(57) = " if(SMableToCloseSub" & numSuffix & " == true) {"
        arr(58) = " SMco" & numSuffix & "();"
        arr(59) = " }"
        arr(60) = " else {"
        ' When closing is not allowed, the timer is cleared on the first tick and SMisWorking was
        ' never set, so later clicks still work.
        arr(61) = " window.clearInterval(SMtimer" & numSuffix & "); }"
        arr(62) = " }"
        arr(63) = " else {"
        arr(64) = " SMoo2" & numSuffix & "(); }"
        arr(65) = " }"
        ' Grows by one step while that does not pass the target, then sets the exact target.
        ' Example: target 103 and step 5 reach 100, then 105 would pass 103, so the height is set
        ' to 103 and the timer stops.
        arr(67) = " function SMoo" & numSuffix & "() {"
        arr(68) = " SMisWorking" & numSuffix & " = true;"
        arr(69) = " if(SMToOpen" & numSuffix & " > 0) {"
        arr(70) = " SMobj" & numSuffix & ".style.display = ""block""; }"
        arr(71) = " if(SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & " <= SMToOpen" & numSuffix & ") {"
        arr(72) = " SMobj" & numSuffix & ".style.height = SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & ";"
        arr(73) = " SMtmpNeedOpen" & numSuffix & " = SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & "; }"
        arr(74) = " else {"
        arr(75) = " window.clearInterval(SMtimer" & numSuffix & ");"
        arr(76) = " SMobj" & numSuffix & ".style.height = SMToOpen" & numSuffix & ";"
        arr(77) = " SMobjOpen" & numSuffix & " = SMobj" & numSuffix & ";"
        arr(78) = " SMtmpNeedOpen" & numSuffix & " = 0;"
        arr(79) = " SMisWorking" & numSuffix & " = false;"
        arr(80) = " SMToOpen" & numSuffix & " = -1;"
        arr(81) = " }"
        arr(82) = " }"
        ' Shrinks while the remaining height minus a step is at least one step. Example: from 100
        ' with step 5 it goes 95 down to 5; at 5, 5 - 5 < 5 holds, so the box is hidden and set to
        ' height 1.
        arr(90) = " function SMco" & numSuffix & "() {"
        arr(91) = " SMisWorking" & numSuffix & " = true;"
        arr(93) = " if(SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & " < SMstep" & numSuffix & ") {"
        arr(94) = " window.clearInterval(SMtimer" & numSuffix & ");"
        arr(95) = " SMobjOpen" & numSuffix & ".style.display = ""none"";"
        arr(96) = " SMobjOpen" & numSuffix & ".style.height = 1;"
        arr(97) = " SMobjOpen" & numSuffix & " = null;"
        arr(98) = " SMisWorking" & numSuffix & " = false;"
        arr(99) = " SMtmpNeedClose" & numSuffix & " = 0;"
        arr(100) = " }"
        arr(101) = " else {"
        arr(102) = " SMobjOpen" & numSuffix & ".style.height = SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & "; }"
        arr(103) = " SMtmpNeedClose" & numSuffix & " = SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & ";"
        arr(104) = " }"
        ' Each tick grows the new box and shrinks the old one. Once the old box falls below 1 it
        ' is hidden, and when the new box has also reached its target, the timer stops and the new
        ' box becomes the tracked open one.
        arr(113) = " function SMoo2" & numSuffix & "() {"
        arr(114) = " SMisWorking" & numSuffix & " = true;"
        arr(115) = " if(SMToOpen" & numSuffix & " > 0) {"
        arr(116) = " SMobj" & numSuffix & ".style.display = ""block""; }"
        arr(118) = " if(SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & " <= SMToOpen" & numSuffix & ") {"
        arr(119) = " SMobj" & numSuffix & ".style.height = SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & ";"
        arr(120) = " SMtmpNeedOpen" & numSuffix & " = SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & ";"
        arr(121) = " }"
        arr(122) = " if(SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & " >= 1) {"
        arr(123) = " SMobjOpen" & numSuffix & ".style.height = SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & ";"
        arr(124) = " SMtmpNeedClose" & numSuffix & " = SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & ";"
        arr(125) = " }"
        arr(126) = " else {"
        arr(127) = " SMobjOpen" & numSuffix & ".style.display = ""none"";"
        arr(128) = " if(SMtmpNeedOpen" & numSuffix & " + SMstep" & numSuffix & " > SMToOpen" & numSuffix & " && SMtmpNeedClose" & numSuffix & " - SMstep" & numSuffix & " < 1) {"
        arr(129) = " window.clearInterval(SMtimer" & numSuffix & ");"
        arr(130) = " SMobj" & numSuffix & ".style.height = SMToOpen" & numSuffix & ";"
        arr(131) = " SMobjOpen" & numSuffix & ".style.display = ""none"";"
        arr(132) = " SMobjOpen" & numSuffix & ".style.height = 1;"
        arr(133) = " SMobjOpen" & numSuffix & " = null;"
        arr(134) = " SMobjOpen" & numSuffix & " = SMobj" & numSuffix & ";"
        arr(135) = " SMtmpNeedOpen" & numSuffix & " = 0;"
        arr(136) = " SMtmpNeedClose" & numSuffix & " = 0;"
        arr(137) = " SMisWorking" & numSuffix & " = false;"
        arr(138) = " SMToClose" & numSuffix & " = -1;"
        arr(139) = " }"
        arr(140) = " }"
        arr(141) = " }"
        ' Finds the image by the element id plus "I"; an empty style or image argument leaves that
        ' part unchanged.
        arr(142) = " function SMcs" & numSuffix & "(SMobj, SMstyle, SMimage) {" & " if(SMstyle != """") {" & " SMobj.className = SMstyle; }" & " if(SMimage != """") {" & " (document.getElementById(SMobj.id + ""I"")).src = SMimage; " & " }" & " }"
        ' Because all the script is on one line, the // comes last so that it hides only the
        ' closing comment marker.
        arr(144) = "//-->"
        arr(145) = "</SCRIPT>"

        GetScript = Join(arr, "")
    End Function
End Class
