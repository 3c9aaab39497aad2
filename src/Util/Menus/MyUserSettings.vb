Imports System.Configuration

Imports System.Runtime.CompilerServices

Namespace Util.Menus

    ''' <summary>
    ''' Marked Obsolete, so any code that references this class gets a compiler warning. Loading and
    ''' saving still go through ApplicationSettingsBase.
    ''' </summary>
    <Obsolete>
    Public Class MyUserSettings
        Inherits ApplicationSettingsBase
        ' Ref :https://www.codeproject.com/Articles/6257/Saving-Window-Size-and-Location-Between-Sessions 


        Sub New()
            ' The parameterless base constructor ties the instance to the settings properties
            ' declared below. Values are read from the settings provider on first indexer access
            ' and are written to the user's store only when Save is called on this instance.
            MyBase.New()
        End Sub
#Region "Propiedades Settings"

        ''' <summary>
        ''' User-scoped values are stored per user. The default "0" applies until a value has been
        ''' saved.
        ''' </summary>
        <UserScopedSetting()>
        <SettingsDescription("Valor de la propiedad [Left] del formulario ")>
        <DefaultSettingValue("0")>
        Public Property WindowLeft() As Double
            Get
                ' Stored values come back as Object, so they are converted to Double.
                Return Convert.ToDouble(Me("WindowLeft"))
            End Get
            Set(ByVal Value As Double)
                ' Assigning through the indexer changes only the in-memory value. The new position
                ' is lost at exit unless Save runs afterwards.
                Me("WindowLeft") = Value
            End Set
        End Property

        ''' <summary>
        ''' Every accessor passes its property name as the indexer key. A key that does not match a
        ''' declared settings property raises SettingsPropertyNotFoundException at runtime.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("0")>
        <SettingsDescription("Valor de la propiedad [Top] del formulario ")>
        Public Property WindowTop() As Double
            Get
                Return Convert.ToDouble(Me("WindowTop"))
            End Get
            Set(ByVal Value As Double)
                Me("WindowTop") = Value
            End Set
        End Property
        ''' <summary>
        ''' Width and Height follow the same pattern as Left and Top. A saved value of 0 comes back
        ''' as 0, so callers must decide whether to apply it.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("0")>
        <SettingsDescription("Valor de la propiedad [Width] del formulario ")>
        Public Property WindowWidth() As Double
            Get
                Return Convert.ToDouble(Me("WindowWidth"))
            End Get
            Set(ByVal Value As Double)
                Me("WindowWidth") = Value
            End Set
        End Property
        <UserScopedSetting()>
        <DefaultSettingValue("0")>
        <SettingsDescription("Valor de la propiedad [Height] del formulario ")>
        Public Property WindowHeight() As Double
            Get
                Return Convert.ToDouble(Me("WindowHeight"))
            End Get
            Set(ByVal Value As Double)
                Me("WindowHeight") = Value
            End Set
        End Property
        ''' <summary>
        ''' The text default "False" is turned into a Boolean by the settings provider, using the
        ''' property's declared type.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("False")>
        <SettingsDescription("Valor de la propiedad [TopMost] del formulario ")>
        Public Property WindowTopMost() As Boolean
            Get
                Return Convert.ToBoolean(Me("WindowTopMost"))
            End Get
            Set(ByVal Value As Boolean)
                Me("WindowTopMost") = Value
            End Set
        End Property
        ''' <summary>
        ''' The default text "White" becomes a Color through that type's converter when no user
        ''' value exists.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("White")>
        <SettingsDescription("Valor de la propiedad [Background] del formulario ")>
        Public Property WindowBackgroundColor() As System.Windows.Media.Color
            Get
                ' The stored value is already a Color, so CType simply unboxes it rather than
                ' parsing text.
                Return CType(Me("WindowBackgroundColor"), Windows.Media.Color)
            End Get
            Set(ByVal value As System.Windows.Media.Color)
                Me("WindowBackgroundColor") = value
            End Set
        End Property
        ''' <summary>
        ''' The default text "Normal" maps to WindowState.Normal.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("Normal")>
        <SettingsDescription("Valor de la propiedad [WindowState] del formulario ")>
        Public Property WindowState() As System.Windows.WindowState
            Get
                ' The stored enum is unboxed straight to WindowState. A value of another type
                ' would raise InvalidCastException here.
                Return CType(Me("WindowState"), System.Windows.WindowState)
            End Get
            Set(ByVal value As System.Windows.WindowState)
                Me("WindowState") = value
            End Set
        End Property

        ''' <summary>
        ''' Font size used when the user has no saved value.
        ''' </summary>
        <UserScopedSetting()>
        <DefaultSettingValue("10")>
        <SettingsDescription("Valor de la propiedad [FontSize] del formulario ")>
        Public Property WindowFontSize() As Double
            Get
                Return CType(Me("WindowFontSize"), Double)
            End Get
            Set(ByVal value As Double)
                Me("WindowFontSize") = value
            End Set
        End Property


#End Region 'Propiedades Settings


    End Class


End Namespace
