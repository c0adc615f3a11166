' ListView column header that adds two settings, a value type and a width behaviour, to the usual
' text, width and alignment. The class only stores them; the enums describe how a column's values
' should be treated and whether its width should scale or stay fixed, for code that reads the
' ValueType and WidthBehaviour properties. The fields start at cvtString and cwbProportional,
' which are the members with value 0, so these match the "0" defaults declared on the properties
' and the designer writes them out only when they differ.
Option Strict On

Public Class RALVONOColumnHeader
    Inherits System.Windows.Forms.ColumnHeader

#Region "Enums"

    ''' <summary>
    ''' The member order fixes the numeric values: cvtString is 0, and that is the value the
    ''' designer default on ValueType refers to.
    ''' </summary>
    Public Enum enmRALVONOListViewColumnValueType
		'Property for ValueType assigned in Designer as can be accessed
		'programmatically.
        cvtString
        cvtDate
        cvtNumber
		cvtFormattedFileSize
    End Enum

    ''' <summary>
    ''' cwbProportional is 0, the value the designer default on WidthBehaviour refers to.
    ''' </summary>
    Public Enum enmRALVONOListViewColumnWidthBehaviour
        cwbProportional
        cwbFixed
    End Enum

#End Region

#Region "Variables"

    Private m_eColumnValueType As enmRALVONOListViewColumnValueType = enmRALVONOListViewColumnValueType.cvtString
    Private m_eColumnWidthBehaviour As enmRALVONOListViewColumnWidthBehaviour = enmRALVONOListViewColumnWidthBehaviour.cwbProportional

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Keeps the field defaults, string values and proportional width.
    ''' </summary>
    Public Sub New()
	
        MyBase.New()
    End Sub

    Public Sub New(ByVal i_Text As String, ByVal i_Width As Integer, ByVal i_TextAlign As HorizontalAlignment, ByVal i_ValueType As enmRALVONOListViewColumnValueType, _
     ByVal i_WidthBehaviour As enmRALVONOListViewColumnWidthBehaviour)

        MyBase.New()

        Text = i_Text
        Width = i_Width
        TextAlign = i_TextAlign

        m_eColumnValueType = i_ValueType
        m_eColumnWidthBehaviour = i_WidthBehaviour

    End Sub

    ''' <summary>
    ''' Name is the key that the ListView column collection uses to look a column up, so this
    ''' overload makes the column findable by i_Key.
    ''' </summary>
    Public Sub New(ByVal i_Key As String, ByVal i_Text As String, ByVal i_Width As Integer, ByVal i_TextAlign As HorizontalAlignment, ByVal i_ValueType As enmRALVONOListViewColumnValueType, _
       ByVal i_WidthBehaviour As enmRALVONOListViewColumnWidthBehaviour)

        MyBase.New()

        Name = i_Key
        Text = i_Text
        Width = i_Width
        TextAlign = i_TextAlign

        m_eColumnValueType = i_ValueType
        m_eColumnWidthBehaviour = i_WidthBehaviour

    End Sub

#End Region

#Region "Properties"

	<System.ComponentModel.DefaultValue(GetType(enmRALVONOListViewColumnValueType), "0")> _
	<System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
	Public Property ValueType() As enmRALVONOListViewColumnValueType
        Get
            Return (m_eColumnValueType)
        End Get

        Set(ByVal Value As enmRALVONOListViewColumnValueType)
            m_eColumnValueType = Value
        End Set
    End Property

	<System.ComponentModel.DefaultValue(GetType(enmRALVONOListViewColumnWidthBehaviour), "0")> _
	<System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
	Public Property WidthBehaviour() As enmRALVONOListViewColumnWidthBehaviour
        Get
            Return (m_eColumnWidthBehaviour)
        End Get

        Set(ByVal Value As enmRALVONOListViewColumnWidthBehaviour)
            m_eColumnWidthBehaviour = Value
        End Set
    End Property

#End Region

End Class
