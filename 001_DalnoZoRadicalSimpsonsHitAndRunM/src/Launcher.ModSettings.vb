' Defines the mod launcher's per-mod setting model, built from sections of a mod's INI file: an
' abstract Setting base with one subclass per kind of setting (multiple choice, language, tick
' box, number, integer, text, label, colour), plus conditions, warnings and named option lists.
' Each constructor first runs the base Setting constructor, which reads the shared Title, ToolTip,
' NoReset and Testing properties. It then reads its own properties, falls back to a default value
' when one is absent or unparsable, and throws a localised exception when the section breaks a
' rule. Multiple choice settings either own an inline option list or share a named
' MultipleChoiceSettingOptions that can map list positions to stored integer values, and their
' defaults are always kept as list positions. Conditions hold a comparison operator and a target
' value, and can be tested against a raw value or against the live WinForms control showing the
' setting.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization
Imports System.IO
Imports DalnoZo.Radical.Simpsons.HitAndRun.Util
Imports DalnoZo.Util

Partial Public Class Launcher
    Implements IDisposable

    Partial Public Class [Mod]
        Inherits Launcher.Resource
        Implements IDisposable


#Region "Setting"

        Partial Public MustInherit Class Setting

            ''' <summary>
            ''' Both lists start empty, and none of the constructors in this class add to them; each
            ''' Warning carries the SettingCondition paired with its message.
            ''' </summary>
            Public Conditions As New List(Of SettingCondition)
            Public Warnings As New List(Of Warning)

            ''' <summary>
            ''' Name is Nothing for LabelSetting instances, so ToString returns Nothing for them.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Name
            End Function

            ''' <summary>
            ''' Section-less constructor: it sets only the owner and name and clears both flags,
            ''' leaving Title and ToolTip unset. The section-less constructors of the subclasses use
            ''' it.
            ''' </summary>
            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String)
                Me.Mod = [Mod]
                Me.Name = Name
                NoReset = False
                Testing = False
            End Sub

            ''' <summary>
            ''' Runs the plain constructor first so NoReset and Testing start False, then overlays
            ''' the common properties when a section is given. A Nothing section leaves Title and
            ''' ToolTip unset, which is what IntegerSetting gets when it is built without a section.
            ''' </summary>
            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                Me.New([Mod], Name)
                If Section IsNot Nothing Then
                    ' Title has three outcomes: no Title property falls back to the setting Name,
                    ' a Title property with an empty value becomes Nothing, and any other value is
                    ' used as written. For example, Name "FOV" with no Title gives Title "FOV",
                    ' while an empty Title= gives Nothing.
                    Dim TitleProperty As INIFile.Section.Property = Section.GetProperty("Title", False, False)
                    If TitleProperty IsNot Nothing Then
                        Title = TitleProperty.Value
                        If Title = "" Then
                            Title = Nothing
                        End If
                    Else
                        Title = Name
                    End If
                    Dim ToolTipProperty As INIFile.Section.Property = Section.GetProperty("ToolTip", False, False)
                    If ToolTipProperty IsNot Nothing Then
                        ToolTip = ToolTipProperty.Value
                    Else
                        ToolTip = Nothing
                    End If
                    ' GetValue writes into the field and reports whether parsing succeeded. When
                    ' the property is missing or unparsable the field is forced back to False, so
                    ' only a readable true value turns the flag on; Testing below follows the same
                    ' pattern.
                    Dim NoResetProperty As INIFile.Section.Property = Section.GetProperty("NoReset", False, False)
                    If NoResetProperty Is Nothing OrElse NoResetProperty.GetValue(NoReset) = False Then
                        NoReset = False
                    End If
                    Dim TestingProperty As INIFile.Section.Property = Section.GetProperty("Testing", False, False)
                    If TestingProperty Is Nothing OrElse TestingProperty.GetValue(Testing) = False Then
                        Testing = False
                    End If
                End If
            End Sub

            ''' <summary>
            ''' A setting marked Testing is enabled only while the launcher's shared Testing flag is
            ''' on; every other setting is always enabled.
            ''' </summary>
            Public Function IsEnabled() As Boolean
                If Testing = True AndAlso Launcher.Testing = False Then Return False Else Return True
            End Function

            ''' <summary>
            ''' Base visibility equals enabledness; overrides such as LanguageSetting add their own
            ''' checks and then defer here.
            ''' </summary>
            Public Overridable Function IsVisible() As Boolean
                If IsEnabled() = False Then Return False
                Return True
            End Function

            ''' <summary>
            ''' A comparison against another setting's value. The base constructor parses the
            ''' Operator property, and subclasses read Value in their own type. Each subclass
            ''' implements both IsMet overloads: the Object one for a stored value, the Control one
            ''' for the control currently displaying the setting.
            ''' </summary>
            Public MustInherit Class SettingCondition
                Public ConditionSetting As Setting
                Public [Operator] As [Operator]
                Public MustOverride Function IsMet(ByVal Value As Object) As Boolean
                Public MustOverride Function IsMet(ByVal Control As Control) As Boolean
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    Me.ConditionSetting = ConditionSetting
                    ' A missing Operator defaults to EqualTo. Names are matched exactly and
                    ' case-sensitively, so "equalto" or any unknown name throws rather than
                    ' falling back.
                    Dim OperatorProperty As INIFile.Section.Property = Section.GetProperty("Operator", False, False)
                    If OperatorProperty Is Nothing Then
                        [Operator] = [Operator].EqualTo
                    Else
                        If OperatorProperty.Value.Equals("EqualTo", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].EqualTo
                        ElseIf OperatorProperty.Value.Equals("NotEqualTo", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].NotEqualTo
                        ElseIf OperatorProperty.Value.Equals("GreaterThanOrEqualTo", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].GreaterThanOrEqualTo
                        ElseIf OperatorProperty.Value.Equals("LessThanOrEqualTo", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].LessThanOrEqualTo
                        ElseIf OperatorProperty.Value.Equals("GreaterThan", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].GreaterThan
                        ElseIf OperatorProperty.Value.Equals("LessThan", StringComparison.InvariantCulture) Then
                            [Operator] = [Operator].LessThan
                        Else
                            Throw New Exception(LanguageLocalisation.ApplyFormat("Unrecognised '{0}' section with '{1}' property value '{2}' '{3}' property value '{4}'.", Section.Name, "Type", "Setting", "Operator", OperatorProperty.Value))
                        End If
                    End If
                End Sub
            End Class

            ''' <summary>
            ''' Condition on a multiple choice setting; Value is compared with the stored value of
            ''' the chosen option, not with its position.
            ''' </summary>
            Public Class MultipleChoiceSettingCondition
                Inherits SettingCondition
                Public Value As Integer
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    ' An absent or non-integer Value property leaves the target at 0.
                    If ValueProperty Is Nothing OrElse ValueProperty.GetValue(Value) = False Then
                        Value = 0
                    End If
                End Sub
                ''' <summary>
                ''' The incoming value is an option position; Options2.GetValue turns it into the
                ''' stored value before CompareValue applies the operator. With Values 10,20,30,
                ''' position 2 yields 30, so a GreaterThanOrEqualTo condition with Value 20 is met;
                ''' lists without Values compare the position itself. ConditionSetting must be a
                ''' MultipleChoiceSetting or the DirectCast throws.
                ''' </summary>
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CompareValue(DirectCast(ConditionSetting, MultipleChoiceSetting).Options2.GetValue(CInt(Value)), Me.Value, [Operator])
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    ' Uses the combo box's selected position, which then goes through the same
                    ' position-to-value mapping.
                    Return IsMet(CType(Control, ComboBox).SelectedIndex)
                End Function
            End Class

            ''' <summary>
            ''' Tick box condition: the constructor accepts only EqualTo, and IsMet ignores the
            ''' operator and tests plain equality.
            ''' </summary>
            Public Class TickBoxSettingCondition
                Inherits SettingCondition
                Public Value As Boolean
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    ' Rejected at load time because IsMet only ever tests equality for this type.
                    If [Operator] <> [Operator].EqualTo Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' and condition setting with '{3}' property value '{4}' '{5}' property value must be '{6}'.", Section.Name, "Type", "Setting", "Type", "TickBox", "Operator", "EqualTo"))
                    End If
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    If ValueProperty Is Nothing OrElse ValueProperty.GetValue(Value) = False Then
                        Value = False
                    End If
                End Sub
                ''' <summary>
                ''' CBool accepts either a boxed stored Boolean or the CheckBox.Checked value passed
                ''' by the control overload.
                ''' </summary>
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CBool(Value) = Me.Value
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    Return IsMet(CType(Control, CheckBox).Checked)
                End Function
            End Class

            ''' <summary>
            ''' Numeric condition compared as Double with any of the six operators; a missing or
            ''' unparsable Value gives 0.0.
            ''' </summary>
            Public Class NumberSettingCondition
                Inherits SettingCondition
                Public Value As Double
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    If ValueProperty Is Nothing OrElse ValueProperty.GetValue(Value) = False Then
                        Value = 0.0
                    End If
                End Sub
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CompareValue(CDbl(Value), Me.Value, [Operator])
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    ' The NumericTextBox value is converted to Double so it goes through the same
                    ' comparison as a stored value.
                    Return IsMet(Convert.ToDouble(CType(Control, NumericTextBox).Value))
                End Function
            End Class

            ''' <summary>
            ''' Whole-number condition compared as Long. NumericUpDown holds a Decimal, so the
            ''' control overload converts it with Convert.ToInt64, which rounds to the nearest
            ''' integer with ties to even.
            ''' </summary>
            Public Class IntegerSettingCondition
                Inherits SettingCondition
                Public Value As Long
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    If ValueProperty Is Nothing OrElse ValueProperty.GetValue(Value) = False Then
                        Value = 0
                    End If
                End Sub
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CompareValue(CLng(Value), Me.Value, [Operator])
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    Return IsMet(Convert.ToInt64(CType(Control, NumericUpDown).Value))
                End Function
            End Class

            ''' <summary>
            ''' Text condition, EqualTo only; an absent Value property means the condition matches
            ''' an empty string.
            ''' </summary>
            Public Class TextSettingCondition
                Inherits SettingCondition
                Public Value As String
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    If [Operator] <> [Operator].EqualTo Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' and condition setting with '{3}' property value '{4}' '{5}' property value must be '{6}'.", Section.Name, "Type", "Setting", "Type", "Text", "Operator", "EqualTo"))
                    End If
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    If ValueProperty IsNot Nothing Then
                        Value = ValueProperty.Value
                    Else
                        Value = ""
                    End If
                End Sub
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CStr(Value) = Me.Value
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    Return IsMet(CType(Control, TextBox).Text)
                End Function
            End Class

            ''' <summary>
            ''' Colour condition, EqualTo only. The target is parsed the same way as ColourSetting's
            ''' default and compared with Color's = operator.
            ''' </summary>
            Public Class ColourSettingCondition
                Inherits SettingCondition
                Public Value As Color
                Public Sub New(ByVal ConditionSetting As Setting, ByVal Section As INIFile.Section)
                    MyBase.New(ConditionSetting, Section)
                    If [Operator] <> [Operator].EqualTo Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' and condition setting with '{3}' property value '{4}' '{5}' property value must be '{6}'.", Section.Name, "Type", "Setting", "Type", "Colour", "Operator", "EqualTo"))
                    End If
                    Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                    Dim Number As Integer
                    ' Value must be "0x" followed by hex digits that fit in 32 bits, read as
                    ' AARRGGBB. Anything else, including a missing property or a "0X" prefix,
                    ' gives 0, which is fully transparent black. For example, 0xFF0000FF parses to
                    ' opaque blue.
                    If ValueProperty Is Nothing OrElse ValueProperty.Value.StartsWith("0x") = False OrElse Integer.TryParse(ValueProperty.Value.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, Number) = False Then
                        Number = 0
                    End If
                    Value = Color.FromArgb(Number)
                End Sub
                Public Overloads Overrides Function IsMet(ByVal Value As Object) As Boolean
                    Return CType(Value, Color) = Me.Value
                End Function
                Public Overloads Overrides Function IsMet(ByVal Control As Control) As Boolean
                    Return IsMet(CType(Control, ColourPicker).Colour)
                End Function
            End Class

            ''' <summary>
            ''' A message paired with a condition. A section without Message throws, while Condition
            ''' is stored as passed without any check.
            ''' </summary>
            Public Class Warning
                Public Message As String
                Public Condition As SettingCondition
                Public Overrides Function ToString() As String
                    Return Message
                End Function
                Public Sub New(ByVal Section As INIFile.Section, ByVal Condition As SettingCondition)
                    Dim MessageProperty As INIFile.Section.Property = Section.GetProperty("Message", False, False)
                    If MessageProperty IsNot Nothing Then
                        Message = MessageProperty.Value
                    Else
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has no '{1}' property.", "SettingWarning", "Message"))
                    End If
                    Me.Condition = Condition
                End Sub
            End Class

            ''' <summary>
            ''' Kinds reported by each subclass's Type property; a subclass can report a kind other
            ''' than its own, e.g. a multiple choice setting with stored values reports Integer.
            ''' </summary>
            Public Enum Types
                MultipleChoice
                TickBox
                Number
                [Integer]
                Text
                Label
            End Enum

        End Class

        ' New options for multiple choice settings with values stored in INI file.
        Public Class MultipleChoiceSettingOptions
            ''' <summary>
            ''' Nothing only for lists made by the parameterless constructor, which IsLegacy
            ''' reports; lists read from a section always have a Name.
            ''' </summary>
            Public ReadOnly Name As String
            ''' <summary>
            ''' Titles in declaration order; a title's position is the option index used by the
            ''' settings and conditions.
            ''' </summary>
            Public ReadOnly Titles As New List(Of String)()
            ''' <summary>
            ''' Optional stored values parallel to Titles. Nothing means each option stores its own
            ''' position; when present, the list has exactly one distinct value per title.
            ''' </summary>
            Private ReadOnly Values As List(Of Integer) = Nothing
            ''' <summary>
            ''' Creates an unnamed legacy list whose Titles the owning setting fills itself, for
            ''' example through MultipleChoiceSetting.Options.
            ''' </summary>
            Public Sub New()
                Name = Nothing
            End Sub
            Public Sub New(ByVal Section As INIFile.Section)
                Dim NameProperty As INIFile.Section.Property = Section.GetProperty("Name", False, False)
                If NameProperty Is Nothing Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section missing '{1}' property.", "MultipleChoiceSettingOptions", "Name"))
                Else
                    Name = NameProperty.Value
                End If
                Dim Title As INIFile.Section.Property = Section.GetProperty("Title", False, False)
                ' Collects every duplicate Title property in order; at least one is required.
                Do Until Title Is Nothing
                    Titles.Add(Title.Value)
                    Title = Title.GetNextDuplicateProperty(False)
                Loop
                If Titles.Count < 1 Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has no '{1}' properties.", "MultipleChoiceSettingOptions", "Title"))
                End If
                Dim IntValue As Integer
                Dim ValueProperty As INIFile.Section.Property = Section.GetProperty("Value", False, False)
                ' Values is created at the first Value property, so even a single unparsable Value
                ' switches the list to stored-value mode. Unparsable entries are skipped rather
                ' than added, and this then surfaces as a count mismatch: two titles with Value=5
                ' and Value=x give Values {5}, which throws.
                Do Until ValueProperty Is Nothing
                    If Values Is Nothing Then
                        Values = New List(Of Integer)()
                    End If
                    If ValueProperty.GetValue(IntValue) Then
                        ' Duplicate stored values are rejected so that GetIndex can map each value
                        ' back to a single position.
                        If Values.Contains(IntValue) Then
                            Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has multiple '{1}' properties with the same value.", "MultipleChoiceSettingOptions", "Value"))
                        Else
                            Values.Add(IntValue)
                        End If
                    End If
                    ValueProperty = ValueProperty.GetNextDuplicateProperty(False)
                Loop
                If Values IsNot Nothing AndAlso Values.Count <> Titles.Count Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' properties has an amount of '{2}' properties not matching the amount of '{3}' properties.", "MultipleChoiceSettingOptions", "Value", "Value", "Title"))
                End If
            End Sub
            ''' <summary>
            ''' Maps a position to its stored value: with Values 10,20,30, GetValue(1) is 20.
            ''' Without Values the index is returned unchanged, and only the Values path can throw
            ''' for an index outside the list.
            ''' </summary>
            Public Function GetValue(ByVal Index As Integer) As Integer
                If Values Is Nothing Then Return Index Else Return Values(Index)
            End Function
            ''' <summary>
            ''' Maps a stored value to its position, or -1 when not found. Without Values a value is
            ''' valid only from 0 to Titles.Count-1, so with three titles GetIndex(3) is -1. With
            ''' Values 10,20,30, GetIndex(30) is 2 and GetIndex(15) is -1.
            ''' </summary>
            Public Function GetIndex(ByVal Value As Integer) As Integer
                If Values Is Nothing Then
                    If Value < 0 OrElse Value >= Titles.Count Then
                        Return -1
                    Else
                        Return Value
                    End If
                Else
                    Return Values.IndexOf(Value)
                End If
            End Function
            Public Function HasValues() As Boolean
                Return Values IsNot Nothing
            End Function
            ''' <summary>
            ''' True for the inline lists built by the parameterless constructor; their options have
            ''' no Values, and their defaults are given as positions.
            ''' </summary>
            Public Function IsLegacy() As Boolean
                Return Name Is Nothing
            End Function
        End Class

        ''' <summary>
        ''' Base of settings shown as a list of options. Options2 supplies the titles and optional
        ''' stored values; subclasses decide whether the setting stores the option text and supply
        ''' the default as an option position.
        ''' </summary>
        Public MustInherit Class MultipleChoiceSetting
            Inherits Setting

            Public Options2 As MultipleChoiceSettingOptions

            ''' <summary>
            ''' Returns an option position, not a stored value; GameEXEPath lets LanguageSetting
            ''' pick a default that matches the installed game.
            ''' </summary>
            Public Overloads MustOverride Function GetDefaultValue(ByVal GameEXEPath As String) As Integer

            ' For pre-1.10 compatibility.
            Public ReadOnly Property Options As List(Of String)
                Get
                    ' Returns the live Titles list, so adding to Options adds titles to Options2.
                    Return Options2.Titles
                End Get
            End Property

            Public MustOverride ReadOnly Property Text As Boolean

            ''' <summary>
            ''' Storage kind: the option text when Text is set, the mapped integer when Options2 has
            ''' stored values, otherwise the plain option position.
            ''' </summary>
            Public Overrides ReadOnly Property Type As Types
                Get
                    If Text Then
                        Return ModLauncherSupport.Launcher.Mod.Setting.Types.Text
                    ElseIf Options2.HasValues() Then
                        Return ModLauncherSupport.Launcher.Mod.Setting.Types.Integer
                    Else
                        Return ModLauncherSupport.Launcher.Mod.Setting.Types.MultipleChoice
                    End If
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String)
                MyBase.New([Mod], Name)
            End Sub

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)
            End Sub

            ''' <summary>
            ''' Only MultipleChoiceSetting2 overrides this to return True.
            ''' </summary>
            Public Overridable Function IsMSAA() As Boolean
                Return False
            End Function

        End Class

        ''' <summary>
        ''' Multiple choice setting read from a Setting section. It either references a named
        ''' options section through an Options property or lists inline Option properties.
        ''' </summary>
        Public Class MultipleChoiceSetting2
            Inherits MultipleChoiceSetting

            ''' <summary>
            ''' Default option position computed by the constructor; it is not used when IsMSAA is
            ''' true.
            ''' </summary>
            Public DefaultValue As Integer

            Public Overloads Overrides Function GetDefaultValue(ByVal GameEXEPath As String) As Integer
                ' The MSAA setting derives its default from the Direct3D8 multisample type list
                ' instead of the INI Default, which the constructor never reads for it.
                If IsMSAA() Then
                    Return Direct3D8.MultiSampleTypes.Last() - 2
                Else
                    Return DefaultValue
                End If
            End Function

            ''' <summary>
            ''' Whether the setting stores its option title rather than a number. It is read from
            ''' the Text property only on the inline-option path and is always False for named
            ''' options.
            ''' </summary>
            Public Text2 As Boolean
            Public Overrides ReadOnly Property Text As Boolean
                Get
                    Return Text2
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                ' The base constructor must run first, because it sets Mod and Name, which IsMSAA
                ' reads further down.
                MyBase.New([Mod], Name, Section)

                Dim OptionsProperty As INIFile.Section.Property = Section.GetProperty("Options", False, False)
                ' Named options are fetched from the mod using the Options property value; named
                ' lists are never text-valued.
                If OptionsProperty IsNot Nothing Then
                    Options2 = [Mod].MultipleChoiceSettingOptions2(OptionsProperty.Value)
                    Text2 = False
                Else
                    ' Inline path: an unnamed list whose Titles are filled through Options, so
                    ' Options2.IsLegacy is True here.
                    Options2 = New MultipleChoiceSettingOptions()
                    ' For pre-1.10 compatibility.
                    Dim OptionProperty As INIFile.Section.Property = Section.GetProperty("Option", False, False)
                    Do Until OptionProperty Is Nothing
                        Options.Add(OptionProperty.Value)
                        OptionProperty = OptionProperty.GetNextDuplicateProperty(False)
                    Loop
                    If Options.Count < 1 Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has no '{3}' properties.", "Setting", "Type", Setting.Types.MultipleChoice.ToString(), "Option"))
                    End If
                    Dim TextProperty As INIFile.Section.Property = Section.GetProperty("Text", False, False)
                    If TextProperty Is Nothing OrElse TextProperty.GetValue(Text2) = False Then
                        Text2 = False
                    End If
                End If

                If Text2 = True AndAlso Options2.HasValues() Then
                    System.Diagnostics.Debugger.Break()
                End If

                ' The MSAA setting skips Default parsing entirely.
                If Not IsMSAA() Then
                    Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                    ' Text settings name their default by title, and the position of the exact
                    ' title is stored. Default=High with options Low,High gives 1, a title that is
                    ' not in the list throws, and no Default gives position 0.
                    If Text2 Then
                        If DefaultProperty Is Nothing Then
                            DefaultValue = 0
                        Else
                            DefaultValue = Options.IndexOf(DefaultProperty.Value)
                            If DefaultValue = -1 Then
                                Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' and '{3}' property value '{4}' has '{5}' property value not matching the value of any '{6}' property.", "Setting", "Type", Setting.Types.MultipleChoice.ToString(), "Text", "1", "Default", "Option"))
                            End If
                        End If
                    Else
                        ' Numeric defaults: a missing or unparsable Default gives position 0, and
                        ' inline lists take the number as a position checked against the option
                        ' count. Named lists translate the number through GetIndex. With Values
                        ' 10,20,30, Default=20 stores 1 and Default=15 throws the stored-value
                        ' message; without Values, Default=5 on three titles throws the
                        ' out-of-range message.
                        Dim NewValue As Integer
                        If DefaultProperty Is Nothing OrElse DefaultProperty.GetValue(NewValue) = False Then
                            DefaultValue = 0
                        ElseIf Options2.IsLegacy = True Then
                            DefaultValue = NewValue
                            If DefaultValue < 0 OrElse DefaultValue >= Options.Count Then
                                Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value higher than or equal to amount of '{4}' properties.", "Setting", "Type", Setting.Types.MultipleChoice.ToString(), "Default", "Option"))
                            End If
                        Else
                            DefaultValue = Options2.GetIndex(NewValue)
                            If DefaultValue = -1 Then
                                If Options2.HasValues Then
                                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value not matching the value of any '{4}' property in '{5}' property value '{6}' section.", "Setting", "Type", Setting.Types.MultipleChoice.ToString(), "Default", "Value", "Options", "MultipleChoiceSettingOptions"))
                                Else
                                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value higher than or equal to amount of '{4}' properties in '{5}' property value '{6}' section with no '{7}' properties.", "Setting", "Type", Setting.Types.MultipleChoice.ToString(), "Default", "Title", "Options", "MultipleChoiceSettingOptions", "Value"))
                                End If
                            End If
                        End If
                    End If
                End If

            End Sub

            ''' <summary>
            ''' True only for a setting named MSAA, in any letter case, inside a mod for which
            ''' HasInternalName("Antialiasing") returns true.
            ''' </summary>
            Public Overloads Overrides Function IsMSAA() As Boolean
                If Me.Mod.HasInternalName("Antialiasing") AndAlso Name.Equals("MSAA", StringComparison.OrdinalIgnoreCase) Then Return True Else Return False
            End Function

        End Class

        ''' <summary>
        ''' Language picker. Its options list starts empty and unnamed, and its defaults are titles
        ''' that GetDefaultValue matches, not positions.
        ''' </summary>
        Public Class LanguageSetting
            Inherits MultipleChoiceSetting
            Public DefaultValue As String
            ''' <summary>
            ''' Optional per-edition defaults, used only when the game executable is detected as an
            ''' International build.
            ''' </summary>
            Public DefaultValueFrench, DefaultValueGerman, DefaultValueSpanish As String
            Public Overloads Overrides Function GetDefaultValue(ByVal GameEXEPath As String) As Integer
                ' Version detection runs only when a path is given and at least one regional
                ' default exists. Final uses the French default, and German and Spanish use their
                ' own. A matching edition without its own default, or any other detection result,
                ' falls through to DefaultValue; with no DefaultValue, position 0 is returned.
                If (GameEXEPath IsNot Nothing) AndAlso (DefaultValueFrench IsNot Nothing OrElse DefaultValueGerman IsNot Nothing OrElse DefaultValueSpanish IsNot Nothing) Then
                    Dim Version As GameSubVersionInternational
                    If File.Exists(GameEXEPath) AndAlso DetectVersion(GameEXEPath, Version, False) = GameVersion.International Then
                        If Version = GameSubVersionInternational.Final Then
                            If DefaultValueFrench IsNot Nothing Then Return Options.IndexOf(DefaultValueFrench, True)
                        ElseIf Version = GameSubVersionInternational.German Then
                            If DefaultValueGerman IsNot Nothing Then Return Options.IndexOf(DefaultValueGerman, True)
                        ElseIf Version = GameSubVersionInternational.Spanish Then
                            If DefaultValueSpanish IsNot Nothing Then Return Options.IndexOf(DefaultValueSpanish, True)
                        End If
                    End If
                End If
                If DefaultValue IsNot Nothing Then Return Options.IndexOf(DefaultValue, True) Else Return 0
            End Function
            ''' <summary>
            ''' Always text-valued, so Type reports Text whatever Options2 holds.
            ''' </summary>
            Public Overrides ReadOnly Property Text As Boolean
                Get
                    Return True
                End Get
            End Property
            Public Sub New(ByVal [Mod] As [Mod], ByVal DefaultValue As String, ByVal DefaultValueFrench As String, ByVal DefaultValueGerman As String, ByVal DefaultValueSpanish As String)
                MyBase.New([Mod], "Language")
                ' A fresh legacy list; this constructor adds no titles to it.
                Me.Options2 = New MultipleChoiceSettingOptions
                Me.DefaultValue = DefaultValue
                Me.DefaultValueFrench = DefaultValueFrench
                Me.DefaultValueGerman = DefaultValueGerman
                Me.DefaultValueSpanish = DefaultValueSpanish
            End Sub
            Public Overrides Function IsVisible() As Boolean
                ' Hidden while there are fewer than two options to choose from; otherwise it is
                ' subject to the usual Testing check.
                If Options.Count < 2 Then Return False
                Return MyBase.IsVisible()
            End Function
        End Class

        ''' <summary>
        ''' Tick box setting; Default is read as a Boolean and falls back to False when missing or
        ''' unparsable.
        ''' </summary>
        Public Class TickBoxSetting
            Inherits Setting
            Public DefaultValue As Boolean
            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.TickBox
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String)
                MyBase.New([Mod], Name)
            End Sub

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)
                Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                If DefaultProperty Is Nothing OrElse DefaultProperty.GetValue(DefaultValue) = False Then
                    DefaultValue = False
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Floating-point setting bounded by Min and Max.
        ''' </summary>
        Public Class NumberSetting
            Inherits Setting
            Public Min As Double
            Public Max As Double
            Public DefaultValue As Double
            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.Number
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)

                ' Missing bounds open the range to the full Double span. Bounds are validated
                ' before the default, and the default falls back to 0.0, so Min=5 without a
                ' Default throws the Default-below-Min error.
                Dim MinProperty As INIFile.Section.Property = Section.GetProperty("Min", False, False)
                If MinProperty Is Nothing OrElse MinProperty.GetValue(Min) = False Then
                    Min = Double.MinValue
                End If
                Dim MaxProperty As INIFile.Section.Property = Section.GetProperty("Max", False, False)
                If MaxProperty Is Nothing OrElse MaxProperty.GetValue(Max) = False Then
                    Max = Double.MaxValue
                End If
                If Max < Min Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value less than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Max", "Min"))
                End If

                Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                If DefaultProperty Is Nothing OrElse DefaultProperty.GetValue(DefaultValue) = False Then
                    DefaultValue = 0.0
                End If
                If DefaultValue < Min Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value less than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Default", "Min"))
                End If
                If DefaultValue > Max Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value higher than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Default", "Max"))
                End If

            End Sub
        End Class

        Public Class IntegerSetting
            Inherits Setting
            Public Min As Long
            Public Max As Long
            Public DefaultValue As Long
            ''' <summary>
            ''' Starts True; only a NoUpDown property that parses as true clears it.
            ''' </summary>
            Public UpDown As Boolean = True
            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.Integer
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)

                ' Without a section, Min, Max and DefaultValue all stay 0 and UpDown stays True.
                If Section IsNot Nothing Then
                    ' Same validation order as NumberSetting but over the Long range; for example,
                    ' Min=1, Max=10 and Default=11 throws the Default-above-Max error.
                    Dim MinProperty As INIFile.Section.Property = Section.GetProperty("Min", False, False)
                    If MinProperty Is Nothing OrElse MinProperty.GetValue(Min) = False Then
                        Min = Long.MinValue
                    End If
                    Dim MaxProperty As INIFile.Section.Property = Section.GetProperty("Max", False, False)
                    If MaxProperty Is Nothing OrElse MaxProperty.GetValue(Max) = False Then
                        Max = Long.MaxValue
                    End If
                    If Max < Min Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value less than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Max", "Min"))
                    End If

                    Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                    If DefaultProperty Is Nothing OrElse DefaultProperty.GetValue(DefaultValue) = False Then
                        DefaultValue = 0
                    End If
                    If DefaultValue < Min Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value less than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Default", "Min"))
                    End If
                    If DefaultValue > Max Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section with '{1}' property value '{2}' has '{3}' property value higher than '{4}' property.", "Setting", "Type", Setting.Types.Number.ToString(), "Default", "Max"))
                    End If

                    Dim NoUpDownValue As Boolean = False
                    Dim NoUpDownProperty As INIFile.Section.Property = Section.GetProperty("NoUpDown", False, False)
                    If NoUpDownProperty Is Nothing OrElse NoUpDownProperty.GetValue(NoUpDownValue) = False Then
                        NoUpDownValue = False
                    End If
                    If NoUpDownValue Then
                        UpDown = False
                    End If
                End If

            End Sub
        End Class

        ''' <summary>
        ''' Free text setting. The Option list holds any number of values, possibly none, and the
        ''' default is used as written, or empty when absent.
        ''' </summary>
        Public Class TextSetting
            Inherits Setting
            Public DefaultValue As String
            Public Password As Boolean
            Public Options As New List(Of String)

            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.Text
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)

                Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                If DefaultProperty IsNot Nothing Then
                    DefaultValue = DefaultProperty.Value
                Else
                    DefaultValue = ""
                End If

                Dim PasswordProperty As INIFile.Section.Property = Section.GetProperty("Password", False, False)
                ' Password defaults to False when the property is missing or unparsable.
                If PasswordProperty Is Nothing OrElse PasswordProperty.GetValue(Password) = False Then
                    Password = False
                End If

                Dim OptionProperty As INIFile.Section.Property = Section.GetProperty("Option", False, False)
                Do Until OptionProperty Is Nothing
                    Options.Add(OptionProperty.Value)
                    OptionProperty = OptionProperty.GetNextDuplicateProperty(False)
                Loop
            End Sub

        End Class

        ''' <summary>
        ''' Unnamed, display-only setting. Passing Nothing as the name means Title is also Nothing
        ''' unless the section gives one.
        ''' </summary>
        Public Class LabelSetting
            Inherits Setting
            Public URL As String
            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.Label
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Section As INIFile.Section)
                MyBase.New([Mod], Nothing, Section)
                Dim URLProperty As INIFile.Section.Property = Section.GetProperty("URL", False, False)
                If URLProperty IsNot Nothing Then
                    If URLProperty.Value.StartsWith("http://", StringComparison.InvariantCulture) = False AndAlso URLProperty.Value.StartsWith("https://", StringComparison.InvariantCulture) = False Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("The value of the '{0}' property must start with '{1}' or '{2}'.", "URL", "http://", "https://"))
                    Else
                        URL = URLProperty.Value
                    End If
                Else
                    URL = Nothing
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Colour setting. The default is parsed as "0x" plus 32-bit AARRGGBB hex, e.g. 0x80FF0000
        ''' is red with alpha 128, and anything else becomes 0, which is transparent black.
        ''' </summary>
        Public Class ColourSetting
            Inherits Setting
            Public DefaultValue As Color
            Public Alpha As Boolean

            Public Overrides ReadOnly Property Type As Types
                Get
                    Return ModLauncherSupport.Launcher.Mod.Setting.Types.Integer
                End Get
            End Property

            Public Sub New(ByVal [Mod] As [Mod], ByVal Name As String, ByVal Section As INIFile.Section)
                MyBase.New([Mod], Name, Section)

                Dim DefaultProperty As INIFile.Section.Property = Section.GetProperty("Default", False, False)
                Dim Number As Integer
                If DefaultProperty Is Nothing OrElse DefaultProperty.Value.StartsWith("0x") = False OrElse Integer.TryParse(DefaultProperty.Value.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, Number) = False Then
                    Number = 0
                End If
                DefaultValue = Color.FromArgb(Number)

                Dim AlphaProperty As INIFile.Section.Property = Section.GetProperty("Alpha", False, False)
                ' Unlike the other flags, Alpha falls back to True, so it is False only when the
                ' section gives a value that parses as false.
                If AlphaProperty Is Nothing OrElse AlphaProperty.GetValue(Alpha) = False Then
                    Alpha = True
                End If
            End Sub

        End Class

        Partial Public Class SettingGroup
            ''' <summary>
            ''' A named group of settings; Settings starts empty, and this constructor only sets the
            ''' name.
            ''' </summary>
            Public Name As String
            Public Settings As New List(Of Setting)

            Public Overrides Function ToString() As String
                Return Name
            End Function

            Public Sub New(ByVal Name As String)
                Me.Name = Name
            End Sub

        End Class

#End Region

    End Class

End Class
