' A WPF user control draws a beaker that can be dragged across a canvas and holds a solution with
' up to four component concentrations. When it loads, it sizes the inner vb3 element to match the
' control, applies its colours, sets the calibration label and remove button visibility, and calls
' ReadXML. ReadXML fills four formula, LOD and linear-range sets from IData.xml, which must happen
' before any molarity text is validated. The three mouse handlers share isdragging, MousePosition,
' xx and yy to move the control. The two text box handlers share rewritingText so they can
' recognise the TextChanged event raised by their own rollbacks.
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Partial Public Class Beaker1
    ''' <summary>
    ''' Each field holds the LODRadial text for one Formula in IData.xml, in file order. ReadXML
    ''' fills them, and the molarity handler converts them with CDbl to get the lower bound for the
    ''' matching text box.
    ''' </summary>
    Private LOD1, LOD2, LOD3, LOD4 As String
    ''' <summary>
    ''' Each field holds the LinearRange text for the matching Formula. The molarity handler
    ''' multiplies it by 1000 to get the upper bound, so "2.5" gives a limit of 2500.
    ''' </summary>
    Private LDR1, LDR2, LDR3, LDR4 As String
    ''' <summary>
    ''' None of these registrations passes metadata, so the defaults are Nothing, 0 or False. WPF
    ''' bindings and styles call SetValue directly, so they skip the extra work done in the
    ''' solutionColor, BeakerColor and scale setters.
    ''' </summary>
    Public Shared solutionColorProperty As DependencyProperty = DependencyProperty.Register("solutionColor", GetType(Brush), GetType(Beaker1))
    Public Shared BeakerColorProperty As DependencyProperty = DependencyProperty.Register("BeakerColor", GetType(Brush), GetType(Beaker1))
    ''' <summary>
    ''' TableTop has no change callback; a new value only takes effect at the start of the next
    ''' drag.
    ''' </summary>
    Public Shared TableTopProperty As DependencyProperty = DependencyProperty.Register("TableTop", GetType(Double), GetType(Beaker1))
    Public Shared scaleProperty As DependencyProperty = DependencyProperty.Register("Scale", GetType(Double), GetType(Beaker1))
    Public Shared CalConcProperty As DependencyProperty = DependencyProperty.Register("CalConc", GetType(String), GetType(Beaker1))
    Public Shared SolutionVolumeProperty As DependencyProperty = DependencyProperty.Register("SolutionVolume", GetType(Double), GetType(Beaker1))
    ''Lockedto could contain S1,S2,S3 for buret or b1,b2,b3,b4 for beaker
    Public Shared lockedtoProperty As DependencyProperty = DependencyProperty.Register("lockedto", GetType(String), GetType(Beaker1))
    ''' <summary>
    ''' ShowRemove defaults to False, so a beaker whose ShowRemove is never set keeps its remove
    ''' button hidden and cannot be dragged.
    ''' </summary>
    Public Shared SolutionProperty As DependencyProperty = DependencyProperty.Register("Solution", GetType(Boolean), GetType(Beaker1))
    Public Shared ShowRemoveProperty As DependencyProperty = DependencyProperty.Register("ShowRemove", GetType(Boolean), GetType(Beaker1))
    Public Shared Concentration1Property As DependencyProperty = DependencyProperty.Register("Concentration1", GetType(String), GetType(Beaker1))
    Public Shared Concentration2Property As DependencyProperty = DependencyProperty.Register("Concentration2", GetType(String), GetType(Beaker1))
    Public Shared Concentration3Property As DependencyProperty = DependencyProperty.Register("Concentration3", GetType(String), GetType(Beaker1))
    Public Shared Concentration4Property As DependencyProperty = DependencyProperty.Register("Concentration4", GetType(String), GetType(Beaker1))
    Public Shared component1Property As DependencyProperty = DependencyProperty.Register("Component1", GetType(String), GetType(Beaker1))
    Public Shared component2Property As DependencyProperty = DependencyProperty.Register("Component2", GetType(String), GetType(Beaker1))
    Public Shared component3Property As DependencyProperty = DependencyProperty.Register("Component3", GetType(String), GetType(Beaker1))
    Public Shared component4Property As DependencyProperty = DependencyProperty.Register("Component4", GetType(String), GetType(Beaker1))

    ''' <summary>
    ''' InitializeComponent creates the named XAML elements that the setters and handlers below
    ''' write to. It has to run before any of them is used.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Beaker_Loaded runs on Loaded and again from the scale setter, which passes a Nothing
    ''' argument; neither argument is used. Setting DataContext to Me lets the XAML bind to the
    ''' properties of this control.
    ''' </summary>
    Public Sub Beaker_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.DataContext = Me
        ' If Width and Height were never set they are NaN, and vb3 gets the same values. The scale
        ' setter sets both to 20 * scale before it calls this method.
        vb3.Width = Me.Width
        vb3.Height = Me.Height
        ' Both branches end with the stroke set, because the BeakerColor setter itself assigns
        ' Beaker.Stroke.
        If BeakerColor Is Nothing Then
            BeakerColor = Brushes.Bisque
        Else
            Me.Beaker.Stroke = Me.BeakerColor
        End If
        ' If solutionColor is still Nothing, the fill and stroke are set to Nothing.
        Sol.Visibility = Windows.Visibility.Visible
        Sol.Fill = solutionColor
        Sol.Stroke = solutionColor
        ' In VB, comparing a string with = to Nothing treats Nothing as an empty string. So an
        ' unset CalConc, an empty CalConc and "0" all hide the label.
        If CalConc = Nothing Or CalConc = "0" Then
            CalLabel.Visibility = Windows.Visibility.Collapsed
        Else
            CalLabel.Visibility = Windows.Visibility.Visible
        End If
        If ShowRemove = False Then
            RemoveButton.Visibility = Windows.Visibility.Collapsed
        Else
            RemoveButton.Visibility = Windows.Visibility.Visible
        End If
        ' The file is read again every time this method runs, including on each change to scale.
        ReadXML()
    End Sub
    ''' <summary>
    ''' These fields hold the drag state shared by MouseDown, MouseMove and MouseUp. xx and yy track
    ''' the Canvas.Left and Canvas.Top values that are written to the control.
    ''' </summary>
    Dim isdragging As Boolean
    Dim MousePosition As Point
    Dim currentPosition As Point
    Dim xx As Double
    Dim yy As Double
    ''' <summary>
    ''' ShowRemove also works as the movability switch here: a beaker without a remove button never
    ''' starts a drag, and neither does one whose property popup is open.
    ''' </summary>
    Private Sub Beaker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        'if beaker is locked then don't let it be moved
        If BeakerProp.IsOpen Or ShowRemove = False Then
            Exit Sub
        End If
        isdragging = True
        ' The press point is measured relative to the beaker itself, because sender is Me.
        MousePosition = e.GetPosition(sender)
        ' yy restarts on each drag from the table top, so the beaker bottom starts on the table.
        ' For example, TableTop 500 and Height 60 give 440. xx starts from the beaker's current
        ' left, where one is set.
        yy = TableTop - Me.Height
        If Not Double.IsNaN(Canvas.GetLeft(Me)) Then xx = Canvas.GetLeft(Me)
        ' Capturing the mouse keeps MouseMove and MouseUp coming to this control even when the
        ' pointer leaves it. MouseUp always releases the capture.
        Me.CaptureMouse()
    End Sub
    Private Sub Beaker_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        ' A non-empty lockedto stops movement even after MouseDown has set isdragging. Nothing
        ' compares equal to "" here, so the default value still allows dragging.
        If Not lockedto = "" Then
            Exit Sub
        End If
        If isdragging Then
            ' The Z index is raised to 10 while dragging so the beaker stays above its siblings.
            ' MouseUp sets it back to 5.
            Panel.SetZIndex(Me, 10)
            currentPosition = e.GetPosition(Me.canvas1)
            ' Every move event adds the pointer's offset from the press point, measured in
            ' canvas1, to the running position. For example, xx 100, press X 10 and current X 30
            ' give xx 120.
            xx = xx + (currentPosition.X - MousePosition.X)
            yy = yy + (currentPosition.Y - MousePosition.Y)
            ' Only the horizontal position is clamped, to the range 0 to 1900; yy has no limit.
            If xx > 1900 Then
                xx = 1900
            End If
            If xx < 0 Then
                xx = 0
            End If
            Canvas.SetLeft(sender, xx)
            Canvas.SetTop(sender, yy)
        End If
    End Sub
    ''' <summary>
    ''' Releasing the mouse always ends the drag. The Z index is reset only if a drag was actually
    ''' in progress.
    ''' </summary>
    Private Sub Beaker_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        Me.ReleaseMouseCapture()
        If Not isdragging Then

        Else
            Panel.SetZIndex(sender, 5)
        End If
        isdragging = False
    End Sub
    ''' <summary>
    ''' The setter paints both stirredSol and Sol. Beaker_Loaded repaints only Sol from the stored
    ''' value.
    ''' </summary>
    Public Property solutionColor() As Brush
        Get
            Return Me.GetValue(Beaker1.solutionColorProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(solutionColorProperty, value)
            Me.stirredSol.Fill = value
            Sol.Fill = value
            Sol.Stroke = value
        End Set
    End Property
    Public Property BeakerColor() As Brush
        Get
            Return Me.GetValue(Beaker1.BeakerColorProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(BeakerColorProperty, value)
            Me.Beaker.Stroke = value
        End Set
    End Property
    ''' <summary>
    ''' Top of the table in pixels to be used to snap to table
    ''' </summary>
    ''' <value>The top of table</value>
    ''' <remarks></remarks>
    Public Property TableTop() As Double
        Get
            Return Me.GetValue(Beaker1.TableTopProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(TableTopProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Setting scale makes the control a square 20 times its value, so scale 3 gives 60 by 60. It
    ''' then reruns Beaker_Loaded to resize vb3, reapply the colours and visibility, and reread
    ''' IData.xml.
    ''' </summary>
    Public Property scale() As Double
        Get
            Return Me.GetValue(Beaker1.scaleProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(scaleProperty, value)
            Me.Width = 20 * scale
            Me.Height = 20 * scale
            Beaker_Loaded(Me.Beaker, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Sets calibration concentration.
    ''' </summary>
    ''' <value>for solutions that are used to for the calibration set to true otherwise set to false</value>
    ''' <remarks>if true then the solution color will be transparent and will have a 'c' label at its center</remarks>
    Public Property CalConc() As String
        Get
            ' Only Beaker_Loaded reads CalConc, and it uses it only to show or hide CalLabel.
            Return Me.GetValue(Beaker1.CalConcProperty)
        End Get
        Set(ByVal value As String)
            SetValue(CalConcProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' sets/returns the current volume of the solution
    ''' </summary>
    ''' <value>The solution volume in ul</value>
    ''' <remarks></remarks>
    Public Property SolutionVolume() As Double
        Get
            ' Within this class, the only writer of SolutionVolume is the double-decimal-point
            ' rollback branch of volumeTextbox_TextChanged.
            Return Me.GetValue(Beaker1.SolutionVolumeProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(SolutionVolumeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' ensures the beaker will not move
    ''' </summary>
    ''' <value>Should be set to S1 for b1,</value>
    ''' <remarks>Should be set to b1 or b2 or b3 or b4</remarks>
    Public Property lockedto() As String
        Get
            ' An empty or Nothing value leaves the beaker free to move. Any other value blocks
            ' MouseMove and lets a double-click open the property popup.
            Return Me.GetValue(Beaker1.lockedtoProperty)
        End Get
        Set(ByVal value As String)
            SetValue(lockedtoProperty, value)
        End Set
    End Property
    Public Property Solution() As Boolean
        Get
            Return Me.GetValue(Beaker1.SolutionProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(SolutionProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Hides the Remove button on the beaker
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ShowRemove() As Boolean
        Get
            Return Me.GetValue(Beaker1.ShowRemoveProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowRemoveProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The molarity handler writes the text of the matching molarity text box here, after filtering
    ''' and clamping it.
    ''' </summary>
    Public Property Concentration1() As String
        Get
            Return Me.GetValue(Beaker1.Concentration1Property)
        End Get
        Set(ByVal value As String)
            SetValue(Concentration1Property, value)
        End Set
    End Property
    Public Property Concentration2() As String
        Get
            Return Me.GetValue(Beaker1.Concentration2Property)
        End Get
        Set(ByVal value As String)
            SetValue(Concentration2Property, value)
        End Set
    End Property
    Public Property Concentration3() As String
        Get
            Return Me.GetValue(Beaker1.Concentration3Property)
        End Get
        Set(ByVal value As String)
            SetValue(Concentration3Property, value)
        End Set
    End Property
    Public Property Concentration4() As String
        Get
            Return Me.GetValue(Beaker1.Concentration4Property)
        End Get
        Set(ByVal value As String)
            SetValue(Concentration4Property, value)
        End Set
    End Property

    ''' <summary>
    ''' ReadXML sets component1 to component4 from the Formula elements in file order.
    ''' ElementCombobox_SelectionChanged can later overwrite component1 only.
    ''' </summary>
    Public Property component1() As String
        Get
            Return Me.GetValue(Beaker1.component1Property)
        End Get
        Set(ByVal value As String)
            SetValue(component1Property, value)
        End Set
    End Property
    Public Property component2() As String
        Get
            Return Me.GetValue(Beaker1.component2Property)
        End Get
        Set(ByVal value As String)
            SetValue(component2Property, value)
        End Set
    End Property
    Public Property component3() As String
        Get
            Return Me.GetValue(Beaker1.component3Property)
        End Get
        Set(ByVal value As String)
            SetValue(component3Property, value)
        End Set
    End Property
    Public Property component4() As String
        Get
            Return Me.GetValue(Beaker1.component4Property)
        End Get
        Set(ByVal value As String)
            SetValue(component4Property, value)
        End Set
    End Property
    ''' <summary>
    ''' A double-click opens the popup only for a locked beaker. Right-clicking Sol opens it with no
    ''' such check. While the popup is open, MouseDown will not start a drag.
    ''' </summary>
    Private Sub Beaker_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick
        If lockedto = "" Then
            Exit Sub
        End If
        BeakerProp.IsOpen = True
    End Sub
    Private Sub RemoveButton_MouseDown(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The parent must be a Panel, or CType throws InvalidCastException.
        CType(Me.Parent, Panel).Children.Remove(Me)
    End Sub
    ''Property window
    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        ' OK only closes the popup; the typed values were already stored by the TextChanged
        ' handlers.
        BeakerProp.IsOpen = False
    End Sub
    ''save selected component
    Private Sub ElementCombobox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' The selected item must be a ComboBoxItem, or CType throws. When the selection is
        ' cleared, s is Nothing and component1 keeps its value.
        Dim s As Windows.Controls.ComboBoxItem = CType(CType(sender, Windows.Controls.ComboBox).SelectedItem, Windows.Controls.ComboBoxItem)
        If Not s Is Nothing Then
            component1 = s.Content
        End If
    End Sub
    ''Molarity of each dye
    Dim rewritingText As Boolean
    Private Sub molarityTextbox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim txt As TextBox = TryCast(sender, TextBox)
        ' rewritingText is set just before this handler rewrites the text itself, so the
        ' TextChanged that rewrite raises is recognised here. Unlike volumeTextbox_TextChanged,
        ' this branch does not return, so the rolled-back text still goes through the LOD and
        ' range checks below. Both handlers share rewritingText.
        If rewritingText Then
            rewritingText = False
            e.Handled = True
        Else
            'get the last entered character
            Dim tchange As TextChange = e.Changes(0)
            Dim addedChars As Integer = tchange.AddedLength
            Dim offset As Integer = tchange.Offset
            ' Splitting on "." gives more than two parts only when the text has a second decimal
            ' point. For example, typing "." after "1.2" gives "1.2." with three parts, so the
            ' inserted dot is removed and "1.2" is stored.
            Dim array() As String = txt.Text.Split(".")
            If array.Count > 2 Then
                rewritingText = True
                txt.Text = txt.Text.Remove(offset, addedChars)
                Select Case txt.Name
                    Case "molarity1Textbox"
                        Concentration1 = txt.Text
                        Exit Select
                    Case "molarity2Textbox"
                        Concentration2 = txt.Text
                        Exit Select
                    Case "molarity3Textbox"
                        Concentration3 = txt.Text
                        Exit Select
                    Case "molarity4Textbox"
                        Concentration4 = txt.Text
                        Exit Select
                End Select
                Exit Sub
            End If

            ' Only the inserted span is tested, not the whole text, so a multi-character paste
            ' passes if the span as a whole is numeric. A pure deletion inserts nothing to test.
            If addedChars > 0 AndAlso Not (IsNumeric(txt.Text.Substring(offset, addedChars)) Or txt.Text.Substring(offset, addedChars) = ".") Then
                'undo whatever change
                rewritingText = True
                ' Setting Text raises TextChanged again, and the rewritingText branch above
                ' catches that event.
                txt.Text = txt.Text.Remove(offset, addedChars)
            End If
        End If

        ' This runs for both normal edits and rollback re-entries. Text that is not yet a number,
        ' such as "" or ".", leaves the stored concentration unchanged.
        Select Case txt.Name
            Case "molarity1Textbox"
                If Not IsNumeric(txt.Text) Then Exit Sub
                ' Text below the LOD is replaced by the LOD. For example, with LOD1 "0.5", typing
                ' "0.2" becomes "0.5". Assigning Text re-enters this handler, which clears Info,
                ' so Info is set after that assignment and the LOD message is the one left.
                If CDbl(txt.Text) < CDbl(LOD1) Then
                    txt.Text = LOD1
                    Info.Text = "LOD = " & LOD1
                    Concentration1 = txt.Text
                    Exit Sub
                Else
                    Info.Text = ""
                End If
                ' With a String on one side and a Double on the other, VB compares them as
                ' numbers. With LDR1 "2.5", "3000" is cut back to "2500", and the "######" format
                ' drops any fraction.
                If txt.Text > LDR1 * 1000 Then
                    txt.Text = (LDR1 * 1000).ToString("######")
                    Info.Text = "Out of LR"
                Else
                    Info.Text = ""
                End If
                Concentration1 = txt.Text
                Exit Select
            ' The three cases below repeat the molarity1 logic for boxes 2 to 4, using their own
            ' LOD and LDR values and concentration properties.
            Case "molarity2Textbox"
                If Not IsNumeric(txt.Text) Then Exit Sub
                If CDbl(txt.Text) < CDbl(LOD2) Then
                    txt.Text = LOD2
                    Info.Text = "LOD = " & LOD2
                    Concentration2 = txt.Text
                    Exit Sub
                Else
                    Info.Text = ""
                End If
                If txt.Text > LDR2 * 1000 Then
                    txt.Text = (LDR2 * 1000).ToString("######")
                    Info.Text = "Out of LR"
                Else
                    Info.Text = ""
                End If
                Concentration2 = txt.Text
                Exit Select
            Case "molarity3Textbox"
                If Not IsNumeric(txt.Text) Then Exit Sub
                If CDbl(txt.Text) < CDbl(LOD3) Then
                    txt.Text = LOD3
                    Info.Text = "LOD = " & LOD3
                    Concentration3 = txt.Text
                    Exit Sub
                Else
                    Info.Text = ""
                End If
                If txt.Text > LDR3 * 1000 Then
                    txt.Text = (LDR3 * 1000).ToString("######")
                    Info.Text = "Out of LR"
                Else
                    Info.Text = ""
                End If
                Concentration3 = txt.Text
                Exit Select
            Case "molarity4Textbox"
                If Not IsNumeric(txt.Text) Then Exit Sub
                If CDbl(txt.Text) < CDbl(LOD4) Then
                    txt.Text = LOD4
                    Info.Text = "LOD = " & LOD4
                    Concentration4 = txt.Text
                    Exit Sub
                Else
                    Info.Text = ""
                End If
                If txt.Text > LDR4 * 1000 Then
                    txt.Text = (LDR4 * 1000).ToString("######")
                    Info.Text = "Out of LR"
                Else
                    Info.Text = ""
                End If
                Concentration4 = txt.Text
                Exit Select
        End Select
    End Sub
    ''' <summary>
    ''' Volume input gets the same character filtering as molarity input, but it has no LOD or range
    ''' limits. Its rewritingText branch returns at once.
    ''' </summary>
    Private Sub volumeTextbox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim txt As TextBox = TryCast(sender, TextBox)

        If rewritingText Then
            rewritingText = False
            e.Handled = True
            Exit Sub
        End If
        'get the last entered character
        Dim tchange As TextChange = e.Changes(0)
        Dim addedChars As Integer = tchange.AddedLength
        Dim offset As Integer = tchange.Offset
        Dim array() As String = txt.Text.Split(".")
        If array.Count > 2 Then
            rewritingText = True
            txt.Text = txt.Text.Remove(offset, addedChars)
            ' This is the only line in this handler that writes SolutionVolume; other edits leave
            ' it as it was, and so does a rolled-back text that is still no number, such as ".".
            If IsNumeric(txt.Text) Then SolutionVolume = Convert.ToDouble(txt.Text)
            Exit Sub
        End If

        ' As in the molarity handler, only the inserted span is checked; a numeric span or a
        ' single "." is kept.
        If addedChars > 0 AndAlso Not (IsNumeric(txt.Text.Substring(offset, addedChars)) Or txt.Text.Substring(offset, addedChars) = ".") Then
            'undo whatever change
            rewritingText = True
            txt.Text = txt.Text.Remove(offset, addedChars)
        End If


    End Sub
    ''Info button show LOD if the volume was too little and shows out of LR if the volume was too high
    Private Sub Sol_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Sol.MouseRightButtonDown
        ' Right-clicking the solution opens the property window whether or not the beaker is
        ' locked.
        BeakerProp.IsOpen = True
    End Sub
    ''' <summary>
    ''' ReadToFollowing only moves forward, so each of the four blocks takes the next Formula,
    ''' LODRadial and LinearRange in document order. The file therefore needs four such sets, each
    ''' with its Formula first.
    ''' </summary>
    Private Sub ReadXML()
        Elem1.Text = ""
        Elem2.Text = ""
        Elem3.Text = ""
        Elem4.Text = ""
        ' The file is loaded from the application's base directory. With XmlResolver set to
        ' Nothing, no external resources referenced by the file are fetched.
        Dim reader As XmlTextReader = New XmlTextReader(System.AppDomain.CurrentDomain.BaseDirectory & "IData.xml")
        reader.XmlResolver = Nothing

        reader.ReadToFollowing("Formula")
        Dim formula As String = reader.ReadString()
        ' The label is the formula followed by padding spaces and "ppb".
        Elem1.Text = formula & " concentration =                 ppb"
        SetValue(component1Property, formula)
        ' The label is measured at 10 points in Segoe UI under en-US culture. If it is wider than
        ' 148 device-independent units, Elem1 gets a 0.5 left margin.
        Dim labelT As New System.Windows.Media.FormattedText(Elem1.Text, System.Globalization.CultureInfo.GetCultureInfo("en-us"), System.Windows.FlowDirection.LeftToRight, New Typeface("Segoe UI"), 10, Brushes.Black)
        If labelT.Width > 148 Then
            Elem1.Margin = New Thickness(0.5, 0, 0, 0)
        End If
        reader.ReadToFollowing("LODRadial")
        LOD1 = reader.ReadString()
        reader.ReadToFollowing("LinearRange")
        LDR1 = reader.ReadString()

        ' This block continues from where the first one stopped, so it reads the second set in the
        ' file.
        reader.ReadToFollowing("Formula")
        formula = reader.ReadString()
        Elem2.Text = formula & " concentration =                 ppb"
        SetValue(component2Property, formula)
        Dim labelT2 As New System.Windows.Media.FormattedText(Elem2.Text, System.Globalization.CultureInfo.GetCultureInfo("en-us"), System.Windows.FlowDirection.LeftToRight, New Typeface("Segoe UI"), 10, Brushes.Black)
        If labelT2.Width > 148 Then
            Elem2.Margin = New Thickness(0.5, 0, 0, 0)
        End If
        reader.ReadToFollowing("LODRadial")
        LOD2 = reader.ReadString()
        reader.ReadToFollowing("LinearRange")
        LDR2 = reader.ReadString()


        reader.ReadToFollowing("Formula")
        formula = reader.ReadString()
        Elem3.Text = formula & " concentration =                 ppb"
        SetValue(component3Property, formula)
        Dim labelT3 As New System.Windows.Media.FormattedText(Elem3.Text, System.Globalization.CultureInfo.GetCultureInfo("en-us"), System.Windows.FlowDirection.LeftToRight, New Typeface("Segoe UI"), 10, Brushes.Black)
        If labelT3.Width > 148 Then
            Elem3.Margin = New Thickness(0.5, 0, 0, 0)
        End If
        reader.ReadToFollowing("LODRadial")
        LOD3 = reader.ReadString()
        reader.ReadToFollowing("LinearRange")
        LDR3 = reader.ReadString()

        reader.ReadToFollowing("Formula")
        formula = reader.ReadString()
        Elem4.Text = formula & " concentration =                 ppb"
        SetValue(component4Property, formula)
        Dim labelT4 As New System.Windows.Media.FormattedText(Elem4.Text, System.Globalization.CultureInfo.GetCultureInfo("en-us"), System.Windows.FlowDirection.LeftToRight, New Typeface("Segoe UI"), 10, Brushes.Black)
        If labelT4.Width > 148 Then
            Elem4.Margin = New Thickness(0.5, 0, 0, 0)
        End If
        reader.ReadToFollowing("LODRadial")
        LOD4 = reader.ReadString()
        reader.ReadToFollowing("LinearRange")
        LDR4 = reader.ReadString()
        ' The reader is closed before the DataSet opens the same file a second time.
        reader.Close()
        ' The Info popup lists the same file's entries, one row for each element.
        Dim elements As New System.Data.DataSet()
        ' DataSet.ReadXml infers a schema from the file, and the grid shows the first table
        ' inferred.
        elements.ReadXml(System.AppDomain.CurrentDomain.BaseDirectory & "IData.xml")
        ElementsGrid.ItemsSource = elements.Tables(0).DefaultView

        Me.DataContext = Me
    End Sub
    Private Sub InfoButton_Click(sender As Object, e As RoutedEventArgs) Handles InfoButton.Click
        ' The Info popup stays open until CloseInfoPopup gets a MouseUp.
        InfoPopup.IsOpen = True
    End Sub
    Private Sub CloseInfoPopup_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles CloseInfoPopup.MouseUp
        InfoPopup.IsOpen = False
    End Sub
End Class
