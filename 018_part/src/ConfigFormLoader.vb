' Fills two lookup tables of recognized settings, then applies settings read from an XML string to
' My.Settings and, on request, shows each value beside its label on CurrentView.UserCtl.
' InitializeSchema must run first, because LoadSettingsXml accepts only keys present in LabelPairs
' and checks Integer values against RangeRules. For each matching element, the My.Settings
' property type decides how the value attribute is converted and checked before it is stored. When
' load is True, a value control is placed to the right of the existing label, and the label is
' tinted green or red. All stored values are saved together once the whole document has been read.
Imports System.Xml

Module ConfigFormLoader
    ''' <summary>
    ''' Keys are the setting names LoadSettingsXml will accept, each paired with a two-string array;
    ''' LoadSettingsXml consults only the keys.
    ''' </summary>
    Public LabelPairs As New Dictionary(Of String, String())
    ''' <summary>
    ''' Element 0 is an integer in every entry. If element 1 is a String, the array is a list of
    ''' labels whose first label belongs to the value in element 0; otherwise element 1 is an
    ''' inclusive upper bound and element 0 the lower bound.
    ''' </summary>
    Public RangeRules As New Dictionary(Of String, Object())
    Public Sub InitializeSchema()
        ' Exits if either table already holds entries, so a second call adds nothing instead of
        ' throwing on duplicate keys from Dictionary.Add.
        If (LabelPairs.Count > 0) Or (RangeRules.Count > 0) Then Exit Sub

        With LabelPairs

            ' Each key must be distinct; a duplicate makes Add throw and leaves both tables partly
            ' filled, and the guard above then blocks any refill.
            .Add(CallerChecker.tk(444804306), New String() {CallerChecker.tk(444802148), CallerChecker.tk(444802165)})
            .Add(CallerChecker.tk(444804327), New String() {CallerChecker.tk(444802068), CallerChecker.tk(444802085)})
            .Add(CallerChecker.tk(444804340), New String() {CallerChecker.tk(444802500), CallerChecker.tk(444802515)})
            .Add(CallerChecker.tk(444804233), New String() {CallerChecker.tk(444802545), CallerChecker.tk(444802462)})

            .Add(CallerChecker.tk(444804255), New String() {CallerChecker.tk(444802380), CallerChecker.tk(444802396)})
            .Add(CallerChecker.tk(444804268), New String() {CallerChecker.tk(444802431), CallerChecker.tk(444802334)})
            .Add(CallerChecker.tk(444804280), New String() {CallerChecker.tk(444802775), CallerChecker.tk(444802785)})

            .Add(CallerChecker.tk(444804175), New String() {CallerChecker.tk(444802731), CallerChecker.tk(444802629)})
            .Add(CallerChecker.tk(444804206), New String() {CallerChecker.tk(444802622), CallerChecker.tk(444803014)})
            .Add(CallerChecker.tk(444804223), New String() {CallerChecker.tk(444802986), CallerChecker.tk(444802994)})
            .Add(CallerChecker.tk(444804109), New String() {CallerChecker.tk(444802934), CallerChecker.tk(444802860)})

            .Add(CallerChecker.tk(444804124), New String() {CallerChecker.tk(444799211), CallerChecker.tk(444799113)})
            .Add(CallerChecker.tk(444804158), New String() {CallerChecker.tk(444799147), CallerChecker.tk(444799048)})
            .Add(CallerChecker.tk(444804553), New String() {CallerChecker.tk(444799006), CallerChecker.tk(444799018)})
            .Add(CallerChecker.tk(444804568), New String() {CallerChecker.tk(444799440), CallerChecker.tk(444799478)})

            .Add(CallerChecker.tk(444804606), New String() {CallerChecker.tk(444799401), CallerChecker.tk(444799301)})
            .Add(CallerChecker.tk(444804591), New String() {CallerChecker.tk(444799242), CallerChecker.tk(444799266)})
            .Add(CallerChecker.tk(444804595), New String() {CallerChecker.tk(444799672), CallerChecker.tk(444799557)})
            .Add(CallerChecker.tk(444804480), New String() {CallerChecker.tk(444799611), CallerChecker.tk(444799488)})

            .Add(CallerChecker.tk(444804535), New String() {CallerChecker.tk(444799525), CallerChecker.tk(444799543)})
            .Add(CallerChecker.tk(444804420), New String() {CallerChecker.tk(444799873), CallerChecker.tk(444799909)})
            .Add(CallerChecker.tk(444804443), New String() {CallerChecker.tk(444799815), CallerChecker.tk(444799848)})
            .Add(CallerChecker.tk(444804458), New String() {CallerChecker.tk(444799758), CallerChecker.tk(444799766)})


            .Add(CallerChecker.tk(444804475), New String() {CallerChecker.tk(444799799), CallerChecker.tk(444800220)})
            .Add(CallerChecker.tk(444804361), New String() {CallerChecker.tk(444800230), CallerChecker.tk(444800241)})
            .Add(CallerChecker.tk(444804378), New String() {CallerChecker.tk(444800144), CallerChecker.tk(444800077)})
            .Add(CallerChecker.tk(444804393), New String() {CallerChecker.tk(444800099), CallerChecker.tk(444800000)})
            .Add(CallerChecker.tk(444804411), New String() {CallerChecker.tk(444800451), CallerChecker.tk(444800489)})

            .Add(CallerChecker.tk(444805103), New String() {CallerChecker.tk(444800328), CallerChecker.tk(444800361)})

            .Add(CallerChecker.tk(444804805), New String() {CallerChecker.tk(444800749), CallerChecker.tk(444800647)})
            .Add(CallerChecker.tk(444804821), New String() {CallerChecker.tk(444800607), CallerChecker.tk(444800639)})
            .Add(CallerChecker.tk(444804837), New String() {CallerChecker.tk(444800557), CallerChecker.tk(444800569)})
            .Add(CallerChecker.tk(444804852), New String() {CallerChecker.tk(444801006), CallerChecker.tk(444800901)})
            .Add(CallerChecker.tk(444804737), New String() {CallerChecker.tk(444800832), CallerChecker.tk(444800879)})
            .Add(CallerChecker.tk(444804753), New String() {CallerChecker.tk(444800770), CallerChecker.tk(444800800)})

            .Add(CallerChecker.tk(444804799), New String() {CallerChecker.tk(444797177), CallerChecker.tk(444797059)})
            .Add(CallerChecker.tk(444804689), New String() {CallerChecker.tk(444796994), CallerChecker.tk(444797024)})
            .Add(CallerChecker.tk(444804608), New String() {CallerChecker.tk(444797386), CallerChecker.tk(444797412)})
            .Add(CallerChecker.tk(444804706), New String() {CallerChecker.tk(444797372), CallerChecker.tk(444797254)})
            .Add(CallerChecker.tk(444804727), New String() {CallerChecker.tk(444797186), CallerChecker.tk(444797223)})

            .Add(CallerChecker.tk(444805069), New String() {CallerChecker.tk(444797573), CallerChecker.tk(444797605)})
            .Add(CallerChecker.tk(444805084), New String() {CallerChecker.tk(444797443), CallerChecker.tk(444797475)})
            .Add(CallerChecker.tk(444805114), New String() {CallerChecker.tk(444797851), CallerChecker.tk(444797885)})

        End With

        With RangeRules

            ' Every key here uses a tk number that also keys LabelPairs, which matters because
            ' LoadSettingsXml reaches RangeRules only after a LabelPairs match; {1, 200} accepts 1
            ' through 200.
            .Add(CallerChecker.tk(444804327), New Object() {1, 200})
            .Add(CallerChecker.tk(444804340), New Object() {0, 100})
            .Add(CallerChecker.tk(444804280), New Object() {0, 1000})

            ' Label list with base 1 and five labels: Length is 6, so valid values are 1 through 1
            ' + 6 - 2 = 5, and value 1 shows element 1.
            .Add(CallerChecker.tk(444804124), New Object() {1, CallerChecker.tk(444797810), CallerChecker.tk(444797700), CallerChecker.tk(444797726), CallerChecker.tk(444797713), CallerChecker.tk(444797739)})
            .Add(CallerChecker.tk(444804553), New Object() {0, 100})

            .Add(CallerChecker.tk(444804480), New Object() {1, CallerChecker.tk(444797757), CallerChecker.tk(444798157), CallerChecker.tk(444798172), CallerChecker.tk(444798166), CallerChecker.tk(444798187), CallerChecker.tk(444798197), CallerChecker.tk(444798084)})
            .Add(CallerChecker.tk(444804458), New Object() {0, 100})

            ' Base 0 with five labels: valid values are 0 through 4, and value 0 shows element 1.
            .Add(CallerChecker.tk(444804475), New Object() {0, CallerChecker.tk(444798096), CallerChecker.tk(444798113), CallerChecker.tk(444798131), CallerChecker.tk(444798045), CallerChecker.tk(444798056)})

            .Add(CallerChecker.tk(444804361), New Object() {0, CallerChecker.tk(444798079), CallerChecker.tk(444797962), CallerChecker.tk(444797973), CallerChecker.tk(444798010), CallerChecker.tk(444798431), CallerChecker.tk(444798436)})

            .Add(CallerChecker.tk(444804378), New Object() {0, CallerChecker.tk(444798455), CallerChecker.tk(444798342), CallerChecker.tk(444798371)})
            .Add(CallerChecker.tk(444804393), New Object() {0, CallerChecker.tk(444797713), CallerChecker.tk(444797700), CallerChecker.tk(444797739), CallerChecker.tk(444797810), CallerChecker.tk(444798280)})

            .Add(CallerChecker.tk(444804411), New Object() {0, CallerChecker.tk(444798274), CallerChecker.tk(444798295), CallerChecker.tk(444798335), CallerChecker.tk(444798215), CallerChecker.tk(444798253)})


            .Add(CallerChecker.tk(444805103), New Object() {0, CallerChecker.tk(444798274), CallerChecker.tk(444798295), CallerChecker.tk(444798335), CallerChecker.tk(444798215), CallerChecker.tk(444798253)})

            .Add(CallerChecker.tk(444804837), New Object() {0, CallerChecker.tk(444798263), CallerChecker.tk(444798657), CallerChecker.tk(444798673)})

            ' Plain bound pair: values 2 through 250 are accepted.
            .Add(CallerChecker.tk(444804737), New Object() {2, 250})
            .Add(CallerChecker.tk(444804753), New Object() {1, CallerChecker.tk(444798691), CallerChecker.tk(444798157), CallerChecker.tk(444798172), CallerChecker.tk(444798166), CallerChecker.tk(444798187), CallerChecker.tk(444798197), CallerChecker.tk(444798084)})

            .Add(CallerChecker.tk(444804706), New Object() {0, 30})

            .Add(CallerChecker.tk(444805069), New Object() {0, CallerChecker.tk(444798598), CallerChecker.tk(444798614), CallerChecker.tk(444798626)})
            .Add(CallerChecker.tk(444805114), New Object() {0, 100})

        End With
    End Sub
    ''' <summary>
    ''' Reads xmlText element by element; load = False only updates and saves My.Settings, while
    ''' load = True also builds display controls on CurrentView.UserCtl, which must already contain
    ''' a label for each key.
    ''' </summary>
    Public Sub LoadSettingsXml(ByVal xmlText As String, ByVal load As Boolean)
        ' Holds the key of the element being handled so the per-element Catch can tint the right
        ' label.
        Dim classKey_Debug As String = String.Empty
        Try
            Dim txtrdr As New XmlTextReader(New System.IO.StringReader(xmlText))
            ' DTD declarations are ignored rather than processed.
            txtrdr.DtdProcessing = DtdProcessing.Ignore
            ' Read is outside the inner Try, so malformed XML escapes to the outer Catch, which
            ' skips both Close and Save.
            While txtrdr.Read
                Try
                    Dim IsValueEnabled As Boolean = True
                    ' Cleared for every node so a failure on a later node never tints the label of
                    ' an earlier key.
                    classKey_Debug = String.Empty
                    If txtrdr.NodeType = XmlNodeType.Element Then
                        If txtrdr.Name = CallerChecker.tk(444803508) Then
                            Dim classKey As String = txtrdr.Item(CallerChecker.tk(444803402))
                            classKey_Debug = classKey
                            If LabelPairs.ContainsKey(classKey) Then
                                ' The declared type of the setting picks the conversion branch
                                ' below; types other than String, Boolean, Integer, Color and Font
                                ' are skipped.
                                Dim _type As Type = My.Settings.Properties(classKey).PropertyType

                                ' Without load this is only a placeholder; with load it is
                                ' replaced by the existing label whose name is a tk prefix plus
                                ' the key.
                                Dim lbl As New Label
                                If load Then
                                    lbl = CType(CurrentView.UserCtl.Controls(CallerChecker.tk(444803800) & classKey), Label)
                                End If
                                ' Used as the color whenever the converter returns Nothing.
                                Dim errorColor As Color = Color.Aqua
                                If _type.Equals(GetType(String)) Then
                                    My.Settings(classKey) = txtrdr.Item(CallerChecker.tk(444803421))
                                    If load Then
                                        Dim lbtext As New Label
                                        lbtext.Name = CallerChecker.tk(444798642) & classKey
                                        lbtext.Text = txtrdr.Item(CallerChecker.tk(444803421))
                                        CurrentView.UserCtl.Controls.Add(lbtext)
                                    End If
                                ElseIf _type.Equals(GetType(Boolean)) Then
                                    ' Stores True only when the value attribute equals the tk
                                    ' string; any other text stores False.
                                    My.Settings(classKey) = txtrdr.Item(CallerChecker.tk(444803421)) = CallerChecker.tk(444806779)
                                    If load Then
                                        Dim lbtext As New Label
                                        lbtext.Name = CallerChecker.tk(444798642) & classKey
                                        ' The Boolean comparison is converted to text for display.
                                        lbtext.Text = txtrdr.Item(CallerChecker.tk(444803421)) = CallerChecker.tk(444806779)
                                        CurrentView.UserCtl.Controls.Add(lbtext)
                                    End If
                                ElseIf _type.Equals(GetType(Integer)) Then
                                    ' The description label is added before any check, so the
                                    ' positioning step below lays it out even when its text stays
                                    ' empty.
                                    Dim lblDesc As New Label
                                    If load Then
                                        lblDesc.Name = CallerChecker.tk(444798642) & classKey
                                        CurrentView.UserCtl.Controls.Add(lblDesc) 'adauga descriptia
                                    End If
                                    If RangeRules.ContainsKey(classKey) Then 'daca e range
                                        ' Implicit conversion from the attribute text; non-numeric
                                        ' text throws here and is handled by the per-element
                                        ' Catch.
                                        Dim val As Integer = txtrdr.Item(CallerChecker.tk(444803421))
                                        ' A String in element 1 marks a label list; otherwise
                                        ' element 1 is the upper bound.
                                        If RangeRules(classKey)(1).GetType().Equals(GetType(String)) Then 'daca arrayul lung con
                                            ' Upper limit is Length - 2 + base; for {1, five
                                            ' labels}, 3 passes (1 <= 3 <= 5) and 6 fails.
                                            If (val >= RangeRules(classKey)(0)) And (val <= RangeRules(classKey).Length - 2 + RangeRules(classKey)(0)) Then
                                                My.Settings(classKey) = val
                                                If load Then
                                                    ' Index is val + 1 - base; with base 1 and val 3,
                                                    ' element 3, the third label, is shown.
                                                    lblDesc.Text = RangeRules(classKey)(val + 1 - RangeRules(classKey)(0))
                                                End If
                                            Else
                                                ' Out-of-range values are not stored, so the setting
                                                ' keeps its previous value.
                                                IsValueEnabled = False
                                                If load Then
                                                    lblDesc.Text = CallerChecker.tk(444798533)
                                                End If
                                            End If
                                        Else
                                            ' With {0, 100}, 100 is stored and 101 is rejected.
                                            If (val >= RangeRules(classKey)(0)) And (val <= RangeRules(classKey)(1)) Then
                                                My.Settings(classKey) = val
                                                If load Then
                                                    lblDesc.Text = val
                                                End If
                                            Else
                                                IsValueEnabled = False
                                                If load Then
                                                    lblDesc.Text = CallerChecker.tk(444798588)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' No range rule: the attribute text is assigned unchecked,
                                        ' and the description label stays blank.
                                        My.Settings(classKey) = txtrdr.Item(CallerChecker.tk(444803421))
                                    End If
                                ElseIf _type.Equals(GetType(Color)) Then

                                    Dim conv As New ColorConverter
                                    Dim tmpCl As Color = errorColor
                                    Dim tmpObj
                                    Try
                                        ' ColorConverter handles the formats it understands; its
                                        ' failure falls through to the manual comma split below.
                                        tmpObj = conv.ConvertFromString(txtrdr.Item(CallerChecker.tk(444803421)))
                                        ' A Nothing result leaves Aqua, which is then stored as a
                                        ' valid color.
                                        tmpCl = If(tmpObj IsNot Nothing, CType(tmpObj, Color), errorColor)
                                    Catch
                                        Try
                                            ' Fallback parsing of comma-separated integers.
                                            Dim rgb() As String = txtrdr.Item(CallerChecker.tk(444803421)).Split(","c)
                                            If rgb.Length = 3 Then
                                                tmpCl = Color.FromArgb(CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2)))
                                            Else
                                                ' Any count other than 3 is read as A,R,G,B, so
                                                ' "128,255,0,0" is half-transparent red; fewer than
                                                ' 3 parts or non-numeric parts throw and mark the
                                                ' value invalid.
                                                tmpCl = Color.FromArgb(CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2)), CInt(rgb(3)))
                                            End If
                                        Catch
                                            IsValueEnabled = False
                                            If load Then
                                                Dim lbtext As New Label
                                                lbtext.Name = CallerChecker.tk(444798642) & classKey
                                                lbtext.Text = CallerChecker.tk(444798493) 'CULOARE INVALIDA
                                                CurrentView.UserCtl.Controls.Add(lbtext)
                                            End If
                                        End Try
                                    End Try

                                    ' The color is stored and previewed only when one of the two
                                    ' parses succeeded.
                                    If IsValueEnabled Then
                                        My.Settings(classKey) = tmpCl

                                        If load Then
                                            Dim pnl As New Panel
                                            pnl.Name = CallerChecker.tk(444798642) & classKey
                                            pnl.BackColor = tmpCl
                                            pnl.BorderStyle = BorderStyle.FixedSingle
                                            CurrentView.UserCtl.Controls.Add(pnl)
                                        End If
                                    End If

                                ElseIf _type.Equals(GetType(Font)) Then

                                    Try
                                        ' Any FontConverter failure lands in the Catch below, and
                                        ' the setting is left unchanged.
                                        Dim elem As Font = New FontConverter().ConvertFromString(txtrdr.Item(CallerChecker.tk(444803421)))
                                        My.Settings(classKey) = elem

                                        If load Then
                                            Dim lbl2 As New Label
                                            lbl2.Name = CallerChecker.tk(444798642) & classKey
                                            ' The sample label shows tk text drawn in the parsed
                                            ' font.
                                            lbl2.Text = CallerChecker.tk(444806658)
                                            lbl2.Font = elem
                                            CurrentView.UserCtl.Controls.Add(lbl2)
                                        End If
                                    Catch
                                        IsValueEnabled = False
                                        If load Then
                                            Dim lbtext As New Label
                                            lbtext.Name = CallerChecker.tk(444798642) & classKey
                                            lbtext.Text = CallerChecker.tk(444798515) 'FONT INVALID
                                            CurrentView.UserCtl.Controls.Add(lbtext)
                                        End If
                                    End Try
                                End If

                                If load Then
                                    ' Every branch names its value control with the same tk prefix
                                    ' plus the key, so this one lookup lays out whichever control
                                    ' was added.
                                    If CurrentView.UserCtl.Controls.ContainsKey(CallerChecker.tk(444798642) & classKey) Then
                                        With CurrentView.UserCtl.Controls(CallerChecker.tk(444798642) & classKey)
                                            ' Anchoring left, right and top makes the control
                                            ' stretch with the width of UserCtl.
                                            .Anchor = AnchorStyles.Right + AnchorStyles.Left + AnchorStyles.Top
                                            ' Label at (10, 20), 100 wide and 20 high, on a
                                            ' 400-wide UserCtl: the control goes to (114, 19) with
                                            ' size 250 by 22.
                                            .Location = New Point(lbl.Location.X + lbl.Width + 4, lbl.Location.Y - 1)
                                            .Size = New Size(CurrentView.UserCtl.Width - lbl.Width - 50, lbl.Height + 2)
                                            If Not IsValueEnabled Then .ForeColor = Color.DarkRed
                                            ' Only labels get a border here; the color panel
                                            ' already has one.
                                            If .GetType().Equals(GetType(Label)) Then CType(CurrentView.UserCtl.Controls(CallerChecker.tk(444798642) & classKey), Label).BorderStyle = BorderStyle.FixedSingle
                                        End With
                                    End If
                                    ' Translucent green for an accepted value, translucent red for
                                    ' a rejected one.
                                    lbl.BackColor = If(IsValueEnabled, Color.FromArgb(180, 200, 255, 200), Color.FromArgb(180, 255, 200, 200))
                                End If

                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any error inside one element is contained here, so the remaining elements
                    ' are still processed; when the key is known, its label is tinted red.
                    If load And classKey_Debug <> String.Empty Then
                        CurrentView.UserCtl.Controls(CallerChecker.tk(444803800) & classKey_Debug).BackColor = Color.FromArgb(180, 255, 200, 200)
                    End If
                End Try
            End While
            txtrdr.Close()

            ' Reached only after the whole document was read; accepted values are then persisted
            ' together.
            My.Settings.Save()
        Catch ex As Exception
            ' Shows both the short message and the full exception text; settings changed before
            ' the failure stay in memory unsaved.
            MsgBox(CallerChecker.tk(444798951) & ex.Message & CallerChecker.tk(444808254) & ex.ToString, MsgBoxStyle.Critical, CallerChecker.tk(444803787))
        End Try
    End Sub
End Module
