''' <summary>
''' A Windows Forms control that shows a caption label, a value textbox and a unit label, and hands
''' unit parsing and formatting to a Class_UnitConversion held in M_Unitconvert. Most properties
''' pass straight through to a child control or to that converter. Text in the textbox goes through
''' UpdateTextboxWithValue: the converter parses the text with its unit and formats it again, then
''' commas may become dots and the text may be cut down to a plain number. Typing sets a changed
''' flag, and pressing Enter or leaving the textbox normalises the text and raises ValueChanged once
''' for the edits since the last raise. The layout setters keep the label, textbox and unit label
''' edge to edge.
''' </summary>
Public Class LabelText

  Public Sub New()
    ' The label height can only be set after InitializeComponent has created the child controls;
    ' redraw repeats this step later.
    MyBase.New()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()

    'Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
    Label.Height = Me.Height

  End Sub

  'Die Eigenschaft wird zu Anzeige des Labels benötigt
  <System.ComponentModel.Category("Basic data"), _
  System.ComponentModel.Description("Set the text for the Label"), _
  System.ComponentModel.Localizable(True)> Public Property TLabel() As String
    Get
      Return Label.Text
    End Get
    Set(ByVal Value As String)
      Label.Text = Value
    End Set
  End Property

  ''' <summary>
  ''' This reads and writes the same converter setting as PrintMultiplyUnit, but it does not
  ''' reformat the textbox.
  ''' </summary>
  <System.ComponentModel.Category("Basic data"), _
  System.ComponentModel.Description("Set the name for the default unit (eg. V (volt), A (ampere)"), _
  System.ComponentModel.Localizable(True)> Public Property DefaultMultUnit() As MultiplyUnit
    Get
      Return M_Unitconvert.MultiplyUnit
    End Get
    Set(ByVal Value As MultiplyUnit)
      M_Unitconvert.MultiplyUnit = Value
    End Set
  End Property

  <System.ComponentModel.Category("Basic data"), _
    System.ComponentModel.Localizable(True), _
 System.ComponentModel.Description("Set the name for the default unit (eg. V (volt), A (ampere)")> Public Property TUnit() As String
    Get
      Return M_Unitconvert.UnitString
    End Get
    Set(ByVal Value As String)
      M_Unitconvert.UnitString = Value
    End Set
  End Property
  <System.ComponentModel.Description("Set a tooltip"), System.ComponentModel.Localizable(True), System.ComponentModel.Category("Basic data")> Public Property ToolTip() As String
    Get
      Return M_Tooltip
    End Get
    Set(ByVal value As String)
      M_Tooltip = value
    End Set
  End Property
  ''' <summary>
  ''' The getter returns 0 and the setter does nothing while no converter exists.
  ''' </summary>
  <System.ComponentModel.Category("Formatting")> Public Property UnitResolution() As Single
    Get
      If M_Unitconvert Is Nothing = True Then
        Return 0
      Else
        Return M_Unitconvert.UnitResolution
      End If
    End Get
    Set(ByVal Value As Single)
      If M_Unitconvert Is Nothing = False Then M_Unitconvert.UnitResolution = Value
    End Set
  End Property
  ''' <summary>
  ''' Setting this reformats the current text at once, so the shown value and unit follow the new
  ''' multiplier.
  ''' </summary>
  <System.ComponentModel.Category("Formatting")> Public Property PrintMultiplyUnit() As MultiplyUnit
    Get
      Return M_Unitconvert.MultiplyUnit
    End Get
    Set(ByVal Value As MultiplyUnit)
      M_Unitconvert.MultiplyUnit = Value
      Me.UpdateTextboxWithValue()
    End Set
  End Property
  ''' <summary>
  ''' The textbox is reformatted straight away so the new unit setting shows without waiting for
  ''' Enter or a focus change.
  ''' </summary>
  <System.ComponentModel.Category("Formatting")> Public Property AllowUserViewUnit() As Boolean
    Get
      Return M_Unitconvert.AllowUserMultiplyUnit
    End Get
    Set(ByVal Value As Boolean)
      M_Unitconvert.AllowUserMultiplyUnit = Value
      Me.UpdateTextboxWithValue()
    End Set
  End Property

  Private M_UnitconvertDisabled As Boolean
  ''' <summary>
  ''' The ValueText setter reads this flag. When it is True, setting text skips the converter, which
  ''' avoids reformatting the textbox on every write.
  ''' </summary>
  <System.ComponentModel.Category("Formatting")> Public Property UnitconvertDisabled() As Boolean
    Get
      Return M_UnitconvertDisabled
    End Get
    Set(ByVal Value As Boolean)
      M_UnitconvertDisabled = Value
    End Set

  End Property

  <System.ComponentModel.Category("Content value")> Public Property StorageExponent() As Integer
    Get
      Return Me.M_Unitconvert.PreExponent
    End Get
    Set(ByVal Value As Integer)
      Me.M_Unitconvert.PreExponent = Value
    End Set
  End Property

  ''' <summary>
  ''' The getter joins number and unit into one string and passes an empty unit, while
  ''' UpdateTextboxWithValue passes the two texts separately.
  ''' </summary>
  <System.ComponentModel.Category("Content value"), _
   System.ComponentModel.Description("Returns the numeric value of the textbox (Double)")> Public Property Value() As Double
    Get
      Return M_Unitconvert.NumericValue(Me.Textbox.Text & Me.lbl_unit.Text, "")
    End Get
    Set(ByVal Value As Double)
      M_Unitconvert.ValueStringWithUnit(Value, Me.Textbox.Text, Me.lbl_unit.Text)
    End Set
  End Property

  <System.ComponentModel.Category("Content value"), _
  System.ComponentModel.Description("Set the text for the Textbox"), _
  System.ComponentModel.Localizable(True)> Public Property ValueText() As String
    Get
      Return Textbox.Text
    End Get
    Set(ByVal Value As String)
      ' With conversion enabled the incoming Value is written and then reformatted.
      If M_UnitconvertDisabled = False Then
        'FUEHRT ZU DOPPELTEN ERGEBNISSEN (DA ALLE TEXTBOXEN NEU GESCHRIEBEN WERDEN, In Unitconvertdisabled vorher True setzen!!!)
        Me.Textbox.Text = Value
        Call UpdateTextboxWithValue()

      Else
        ' With conversion off, only the plain numeric filter can change the incoming text, and
        ' only when IsNumericValue is set.
        If Me.M_IsNumericValue = True Then
          Me.Textbox.Text = Me.GetNumericValueFromString(Value)
        Else
          Me.Textbox.Text = Value
        End If
      End If
    End Set
  End Property

  <System.ComponentModel.Category("Content value"), _
  System.ComponentModel.Localizable(True), _
   System.ComponentModel.Description("get the formatted value from the textbox")> Public ReadOnly Property ValueFormatted() As String
    Get
      Return Textbox.Text & lbl_unit.Text
    End Get
  End Property

  <System.ComponentModel.Category("Layout"), _
   System.ComponentModel.Description("Align the value text")> Public Property AlignTextbox() As System.Windows.Forms.HorizontalAlignment
    Get
      Return Textbox.TextAlign
    End Get
    Set(ByVal value As System.Windows.Forms.HorizontalAlignment)
      Textbox.TextAlign = value
    End Set
  End Property

  ''' <summary>
  ''' The textbox's right edge stays on the unit label's left edge, and the caption label fills the
  ''' space up to the textbox. Example: label at 0, unit label at 200, value 80 gives a textbox 120
  ''' wide and a label 80 wide.
  ''' </summary>
  <System.ComponentModel.Category("Layout"), _
   System.ComponentModel.Description("Textbox position relative to left corner")> Public Property TextboxXPos() As Integer
    Get
      Return Me.Textbox.Left
    End Get
    Set(ByVal Value As Integer)
      Me.Textbox.Left = Value
      Me.Textbox.Width = lbl_unit.Left - Me.Textbox.Left
      Me.Label.Width = Me.Textbox.Left - Me.Label.Left
    End Set
  End Property

  ''' <summary>
  ''' The unit label stretches to the control's right edge, and the textbox shrinks or grows to meet
  ''' it. Example: control width 250, value 200 gives a unit label 50 wide.
  ''' </summary>
  <System.ComponentModel.Category("Layout"), _
   System.ComponentModel.Description("unit label position relative to left corner")> Public Property UnitLabelXPos() As Integer
    Get
      Return lbl_unit.Left
    End Get
    Set(ByVal Value As Integer)
      Me.lbl_unit.Left = Value
      lbl_unit.Width = Me.Width - lbl_unit.Left
      Me.Textbox.Width = lbl_unit.Left - Me.Textbox.Left
    End Set
  End Property

  <System.ComponentModel.Category("ForeColor")> Public Property FCTextbox() As Drawing.Color
    Get
      Return Textbox.ForeColor
    End Get
    Set(ByVal Value As Drawing.Color)
      Textbox.ForeColor = Value
    End Set
  End Property

  <System.ComponentModel.Category("ForeColor")> Public Property FCLabel() As Drawing.Color
    Get
      Return Label.ForeColor
    End Get
    Set(ByVal Value As Drawing.Color)
      Label.ForeColor = Value
    End Set
  End Property

  <System.ComponentModel.Category("ForeColor")> Public Property FCOptionalLabel() As Drawing.Color
    Get
      Return OptionalLabel.ForeColor
    End Get
    Set(ByVal Value As Drawing.Color)
      OptionalLabel.ForeColor = Value
    End Set
  End Property

  <System.ComponentModel.Category("BackColor")> Public Property BCTextbox() As Drawing.Color
    Get
      Return Textbox.BackColor
    End Get
    Set(ByVal Value As Drawing.Color)
    End Set
  End Property

  <System.ComponentModel.Category("BackColor")> Public Property BCLabel() As Drawing.Color
    Get
      Return Label.BackColor
    End Get
    Set(ByVal Value As Drawing.Color)
      Label.BackColor = Value
    End Set
  End Property

  <System.ComponentModel.Category("BackColor")> Public Property BCOptionalLabel() As Drawing.Color
    Get
      Return OptionalLabel.BackColor
    End Get
    Set(ByVal Value As Drawing.Color)
      OptionalLabel.BackColor = Value
    End Set
  End Property

#Region "custom behaviour properties"

  Private M_IsObligatedField As Boolean
  ''' <summary>
  ''' The obligated marker's visibility follows this flag, so setting it also shows or hides that
  ''' marker.
  ''' </summary>
  Public Property IsObligatedField() As Boolean
    Get
      Return M_IsObligatedField
    End Get
    Set(ByVal value As Boolean)
      M_IsObligatedField = value
      LBL_Obligated.Visible = M_IsObligatedField
    End Set
  End Property

  ''' <summary>
  ''' When set, UpdateTextboxWithValue and the ValueText setter reduce the text to a plain number
  ''' through GetNumericValueFromString.
  ''' </summary>
  Private M_IsNumericValue As Boolean
  Public Property IsNumericValue() As Boolean
    Get
      Return M_IsNumericValue
    End Get
    Set(ByVal Value As Boolean)
      M_IsNumericValue = Value
    End Set
  End Property

  ''' <summary>
  ''' This is on by default, so UpdateTextboxWithValue turns every comma into a dot unless it is
  ''' switched off.
  ''' </summary>
  Private M_ReplaceCommaByDot As Boolean = True
  Public Property ReplaceCommaByDot() As Boolean
    Get
      Return M_ReplaceCommaByDot
    End Get
    Set(ByVal Value As Boolean)
      M_ReplaceCommaByDot = Value
    End Set
  End Property

  Private M_Flatstyle As System.Windows.Forms.FlatStyle = System.Windows.Forms.FlatStyle.Standard
  ''' <summary>
  ''' Setting this pushes the style to the caption and optional labels through SetFlatstyles.
  ''' </summary>
  Public Property FlatStyle() As System.Windows.Forms.FlatStyle
    Get
      Return M_Flatstyle
    End Get
    Set(ByVal Value As System.Windows.Forms.FlatStyle)
      M_Flatstyle = Value
      SetFlatstyles()
    End Set
  End Property

  Private M_TextBoxAlign As System.Drawing.ContentAlignment = Drawing.ContentAlignment.BottomRight
  Public WriteOnly Property TextBoxAlign() As System.Drawing.ContentAlignment
    Set(ByVal Value As System.Drawing.ContentAlignment)
      M_TextBoxAlign = Value
    End Set
  End Property

  Private M_Unitconvert As Class_UnitConversion = New Class_UnitConversion
  Private M_SelectedUnit As MultiplyUnit = MultiplyUnit.best_fit
  Private M_MultiplyUnitSetByUser As Boolean = True

  ''' <summary>
  ''' Showing or hiding the optional label calls redraw so the heights are worked out again.
  ''' </summary>
  Public Property EnableOptionalLabel() As Boolean
    Get
      Return OptionalLabel.Visible
    End Get
    Set(ByVal Value As Boolean)
      OptionalLabel.Visible = Value
      redraw()
    End Set
  End Property

  Public Property TextboxReadOnly() As Boolean
    Get
      Return Textbox.ReadOnly
    End Get
    Set(ByVal Value As Boolean)
      Textbox.ReadOnly = Value
      Textbox.Refresh()
    End Set
  End Property

  ''' <summary>
  ''' Switching multiline calls redraw, which stretches a multiline textbox to the control's height.
  ''' </summary>
  Public Property Multiline_Textbox() As Boolean
    Get
      Return Textbox.Multiline
    End Get
    Set(ByVal Value As Boolean)
      Textbox.Multiline = Value
      redraw()
    End Set
  End Property

  ''' <summary>
  ''' Only digits, '-', '.' and ',' are kept; any other character is appended to the control's own
  ''' Text instead. The first comma becomes a dot. A second comma or a second minus sets BadFormat,
  ''' and the result is "0". Example: "-1,5V" keeps "-1.5", sends "V" to Text and returns "-1.5".
  ''' "1,2,3" returns "0", and so does input with no usable characters.
  ''' </summary>
  Private Function GetNumericValueFromString(ByVal i_string As String) As String
    Dim loc_result As String = ""
    Dim HaveDot As Boolean
    Dim HaveMinus As Boolean
    Dim BadFormat As Boolean
    For i As Integer = 0 To i_string.Length - 1
      Dim char0 As Char = i_string.Substring(i, 1)
      If (Asc(char0) >= 48 And Asc(char0) <= 57) Or char0 = "-" Or char0 = "." Or char0 = "," Then
        Select Case char0
          Case "-"c
            If HaveMinus = False Then
              HaveMinus = True
            Else
              BadFormat = True
            End If
          Case ","c
            If HaveDot = False Then
              HaveDot = True
              char0 = "."
            Else
              BadFormat = True
            End If
        End Select
        loc_result = loc_result & char0
      Else
        Me.Text = Me.Text & char0
      End If
    Next
    If BadFormat = True Then Return "0"
    If loc_result = "" Then Return "0"
    ' Val always reads '.' as the decimal point and stops at the first character it cannot use;
    ' the result is written with '.' too, whatever the culture.
    Dim i_value As Double = Val(loc_result)
    Return i_value.ToString(Globalization.CultureInfo.InvariantCulture)
  End Function
  ''' <summary>
  ''' This works the same way as the one-argument version, then clamps the number into min..max.
  ''' Example: "150" with min 0 and max 100 returns "100". The bad-format and empty cases still
  ''' return "0", even when 0 lies outside the range.
  ''' </summary>
  Private Function GetNumericValueFromString(ByVal i_string As String, ByVal min As Double, ByVal max As Double) As String
    Dim loc_result As String = ""
    Dim HaveDot As Boolean
    Dim HaveMinus As Boolean
    Dim BadFormat As Boolean
    For i As Integer = 0 To i_string.Length - 1
      Dim char0 As Char = i_string.Substring(i, 1)
      If (Asc(char0) >= 48 And Asc(char0) <= 57) Or char0 = "-" Or char0 = "." Or char0 = "," Then
        Select Case char0
          Case "-"c
            If HaveMinus = False Then
              HaveMinus = True
            Else
              BadFormat = True
            End If
          Case ","c
            If HaveDot = False Then
              HaveDot = True
              char0 = "."
            Else
              BadFormat = True
            End If
        End Select
        loc_result = loc_result & char0
      Else
        Me.Text = Me.Text & char0
      End If
    Next
    If BadFormat = True Then Return "0"
    If loc_result = "" Then Return "0"
    If Val(loc_result) > max Then Return max.ToString(Globalization.CultureInfo.InvariantCulture)
    If Val(loc_result) < min Then Return min.ToString(Globalization.CultureInfo.InvariantCulture)
    Dim i_value As Double = Val(loc_result)
    Return i_value.ToString(Globalization.CultureInfo.InvariantCulture)
  End Function
#End Region

    ''' <summary>
    ''' The steps run in a fixed order: first the converter parses and re-formats, then commas are
    ''' replaced, and the numeric filter runs last on the final text. A reformat that changes the
    ''' text fires TextChanged, which sets M_ValueChanged, so the Enter and Leave handlers can raise
    ''' ValueChanged even when the user typed nothing new.
    ''' </summary>
    Private Sub UpdateTextboxWithValue()

        Dim ilng_value As Double = 0
        If M_Unitconvert Is Nothing = False Then
            ilng_value = M_Unitconvert.NumericValue(Me.Textbox.Text, Me.lbl_unit.Text)
            Call M_Unitconvert.ValueStringWithUnit(ilng_value, Me.Textbox.Text, Me.lbl_unit.Text)
        End If
        If M_ReplaceCommaByDot = True Then Me.Textbox.Text = Me.Textbox.Text.Replace(",", ".")
        If M_IsNumericValue = True Then Me.Textbox.Text = Me.GetNumericValueFromString(Me.Textbox.Text)
    End Sub

  ''' <summary>
  ''' The returned string is whatever the two locals hold after the converter call, joined as number
  ''' then unit.
  ''' </summary>
  Public Function FormatStringWithValue(ByVal iValue As Long) As String
    Dim loc_newformatted As String = Nothing
    Dim loc_unit As String = Nothing
    Call M_Unitconvert.ValueStringWithUnit(iValue, loc_newformatted, loc_unit)
    Return loc_newformatted & loc_unit
  End Function

  Private M_Manualresize As Boolean
  ''' <summary>
  ''' The caption label always takes the control's full height. The unit label copies the textbox
  ''' height, which is the control height only when the textbox is multiline.
  ''' </summary>
  Private Sub redraw()
    Label.Height = Me.Height               'dass die im element markierte textzeile oben steht

    If Textbox.Multiline = True Then
      Textbox.Height = Me.Height
    End If
    lbl_unit.Height = Textbox.Height 'Dass das label genauso tief ist wie die Textbox
    M_Manualresize = False

  End Sub
  ''' <summary>
  ''' The style goes to the caption and optional labels; the textbox is not changed.
  ''' </summary>
  Private Sub SetFlatstyles()
    Me.Label.FlatStyle = M_Flatstyle
    OptionalLabel.FlatStyle = M_Flatstyle


  End Sub
    Public Event ValueChanged(ByVal sender As Object)
    ''' <summary>
    ''' Any text change marks the value as changed, including changes made by the control's own
    ''' formatting.
    ''' </summary>
    Private Sub TB_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Textbox.TextChanged
        M_ValueChanged = True
    End Sub
    Private Sub Textbox_PossibleEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Textbox.KeyDown
        ' Only a plain Enter counts. Because KeyData includes modifiers, Shift+Enter or Ctrl+Enter
        ' does not trigger the update.
        If e.KeyData = Keys.Enter Then
            Call UpdateTextboxWithValue()
            ' The flag is cleared after raising, so further Enters with no new edits do not raise
            ' the event again.
            If M_ValueChanged = True Then
                RaiseEvent ValueChanged(Me)
                M_ValueChanged = False
            End If
        End If
    End Sub
    Private M_ValueChanged As Boolean = False
    ''' <summary>
    ''' Both Leave and LostFocus are handled, so one focus change can run this twice. The second run
    ''' raises the event only if the first run's reformatting changed the text again.
    ''' </summary>
    Private Sub TB_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Textbox.Leave, Textbox.LostFocus 'Für den Fall, das der Wert mit der Maustaste verstellt wird
        Call UpdateTextboxWithValue()
        If M_ValueChanged = True Then
            RaiseEvent ValueChanged(Me)
            M_ValueChanged = False
        End If
    End Sub


    Private M_Tooltip As String
End Class
