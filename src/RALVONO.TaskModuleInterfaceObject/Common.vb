Imports RALVONO.Common
Imports RALVONO.Common.Base
Imports RALVONO.Common.Base.Streams
Imports RALVONO.TaskModuleInterface
Imports System.IO

Public Class Common

	' Reads the value of a result item from its stream according to
	' the display format.
	Public Shared Sub InterceptValueInformation(ByVal i_WasRun As Boolean, ByVal i_Stream As Stream, ByVal i_DisplayFormat As TaskResultItemDisplayFormat, ByRef o_Value_Boolean As Boolean, ByRef o_Value_IntegerA As Integer, ByRef o_Value_IntegerB As Integer, ByRef o_Value_Float As Single)
		' Every output is reset first, so a caller gets False or zero for anything not read:
		' when the task was not run, for None and UseViewer, and before an unknown format throws.
		o_Value_Boolean = False
		o_Value_IntegerA = 0
		o_Value_IntegerB = 0
		o_Value_Float = 0.0F
		' When the task was not run, nothing is read and the stream position stays where it
		' was.
		If i_WasRun Then
			Select Case i_DisplayFormat
				' None and UseViewer read nothing from the stream.
				Case TaskResultItemDisplayFormat.None
				Case TaskResultItemDisplayFormat.BooleanPassFail, TaskResultItemDisplayFormat.BooleanYesNo, TaskResultItemDisplayFormat.BooleanTrueFalse
					StreamMethods.StreamLoad_Boolean(i_Stream, o_Value_Boolean)
				Case TaskResultItemDisplayFormat.Integer
					StreamMethods.StreamLoad_Integer(i_Stream, o_Value_IntegerA)
				Case TaskResultItemDisplayFormat.Number, TaskResultItemDisplayFormat.Percentage, TaskResultItemDisplayFormat.HHMMSS
					StreamMethods.StreamLoad_Single(i_Stream, o_Value_Float)
				' AOutOfB reads two integers in order, A and then B.
				Case TaskResultItemDisplayFormat.AOutOfB
					StreamMethods.StreamLoad_Integer(i_Stream, o_Value_IntegerA)
					StreamMethods.StreamLoad_Integer(i_Stream, o_Value_IntegerB)
				Case TaskResultItemDisplayFormat.UseViewer
				' Any other format value, including an integer that does not match the enum,
				' throws here.
				Case Else
					Throw New ApplicationException(UserMessages.CreateUserMessage(BaseUserMessages.P918, "DisplayFormat", ""))
			End Select
		End If
	End Sub

End Class

   ' Collection of task variants.
' {B28AA54C-E123-4BC4-AAFC-6EA5F4319A4C}
' The following data is saved for each task variant.
   ' DataFormat_TaskVariants      GUID
   ' Count                        Integer
' Repeat for Count task variants:
'    Name                      UnicodeString
'    Description               UnicodeString
Public Class TaskVariant
	Public Name As String
	Public Description As String
End Class

Public Class TaskVariants
	Inherits List(Of TaskVariant)

	''' <summary>
	''' Load and save both use this constant, so the two always agree on the format.
	''' </summary>
	Private Const DataFormat_TaskVariants As String = "{B28AA54C-E123-4BC4-AAFC-6EA5F4319A4C}"

	''' <summary>
	''' Items are appended to the list as it stands, so call Clear first to replace its
	''' contents.
	''' </summary>
	Public Sub LoadFromStream(ByVal i_Stream As Stream)
		Dim DataFormat As Guid
		StreamLoad_GUID(i_Stream, DataFormat)

		Select Case DataFormat
			Case New Guid(DataFormat_TaskVariants)
				Dim Count As Integer
				StreamLoad_Integer(i_Stream, Count)
				' A count of zero or less reads no entries.
				For Index As Integer = 0 To Count - 1
					Dim TaskVariant As New TaskVariant
					' The variant is added before its strings are read, so if a read throws,
					' the list keeps it.
					Add(TaskVariant)
					StreamLoad_UnicodeString(i_Stream, TaskVariant.Name)
					StreamLoad_UnicodeString(i_Stream, TaskVariant.Description)
				Next Index
			Case Else
				Global.RALVONO.Common.Core.Common.ThrowUnrecognizedDataFormat()
		End Select

	End Sub

	' This routine should generally not be used.  It is
	' included for building the Task Module Interface test.
	Public Sub SaveToStream(ByVal i_Stream As Stream)

		StreamSave_GUID(i_Stream, New Guid(DataFormat_TaskVariants))
		StreamSave_Integer(i_Stream, Count)
		For Index As Integer = 0 To Count - 1
			Dim TaskVariant As TaskVariant = Item(Index)
			StreamSave_UnicodeString(i_Stream, TaskVariant.Name)
			StreamSave_UnicodeString(i_Stream, TaskVariant.Description)
		Next Index

	End Sub

End Class

   ' The result item is saved as follows.
' {1C0280F1-8320-4595-BA76-2B63CBD55A76}
' TypeID
' GroupName
' Name
' Description
' DisplayFormat
' Precision
   ' Units
   ' UnitsBeforeAfter
   ' IncludeSpace
   ' GoodDirection
   ' FormatID
' WasRun
' Stream                The stream contents depend on the display format.
' DisplayAtEnd
Public Class TaskResultItem

       ' Result item type.
       Public TypeID As Guid

	' Group name.
	Public GroupName As String

	' Item name.
	Public Name As String

	' Item description.
	Public Description As String

       ' Display format of the result.
       Public DisplayFormat As TaskResultItemDisplayFormat

	' Display precision for floating point
      	Public Precision As Integer

       ' Units.
   	Public Units As String

	' Indicates whether units follow (after) the result.
	Public UnitsBeforeAfter As TaskResultItemUnitsBeforeAfter

	' Indicates whether a space is included.
	Public IncludeSpace As Boolean

	' Direction of good quality.
	Public GoodDirection As TaskResultItemGoodDirection

       ' Format identification number.
       Public FormatID As Guid

       ' Indicates whether the analysis was run.
       Public WasRun As Boolean

       ' The result value.
       Public Stream As Stream = New MemoryStream

	' Indicates whether the item is to be displayed at the
       ' end of the result list.
       Public DisplayAtEnd As Boolean

	' Clears the task result item.
	Public Sub Clear()
		TypeID = Global.RALVONO.Common.Base.Common.ZeroGUID()
		GroupName = ""
		Name = ""
		Description = ""
		DisplayFormat = 0
		Precision = 0
		Units = ""
		UnitsBeforeAfter = 0
		IncludeSpace = False
		GoodDirection = 0
           FormatID = Global.RALVONO.Common.Base.Common.ZeroGUID()
           WasRun = False
           StreamMethods.ClearStream(Stream)
           DisplayAtEnd = False
  		End Sub

	' Loads the task result item from a stream.
       Public Sub LoadFromStream(ByVal i_Stream As Stream)
		' Clearing first means no field keeps a value from an earlier load.
		Clear()
		Try
			Dim DataFormat As Guid
               Dim Value_Integer As Integer

			StreamLoad_GUID(i_Stream, DataFormat)

               Select Case DataFormat
                   ' The fields must be read in exactly the order SaveToStream writes them. Any
                   ' change to the layout needs a new format GUID.
                   Case New Guid("{1C0280F1-8320-4595-BA76-2B63CBD55A76}")
                       StreamLoad_GUID(i_Stream, TypeID)
                       StreamLoad_UnicodeString(i_Stream, GroupName)
                       StreamLoad_UnicodeString(i_Stream, Name)
                       StreamLoad_UnicodeString(i_Stream, Description)
                       StreamLoad_Integer(i_Stream, Value_Integer)
                       ' The integer is cast without a range check, so an unknown value is stored
                       ' as it is.
                       DisplayFormat = CType(Value_Integer, TaskResultItemDisplayFormat)
                       StreamLoad_Integer(i_Stream, Precision)
                       StreamLoad_UnicodeString(i_Stream, Units)
                       StreamLoad_Integer(i_Stream, Value_Integer)
                       UnitsBeforeAfter = CType(Value_Integer, TaskResultItemUnitsBeforeAfter)
                       StreamLoad_Boolean(i_Stream, IncludeSpace)
                       StreamLoad_Integer(i_Stream, Value_Integer)
                       GoodDirection = CType(Value_Integer, TaskResultItemGoodDirection)
                       StreamLoad_GUID(i_Stream, FormatID)
                       StreamLoad_Boolean(i_Stream, WasRun)
                       StreamLoad_Stream(i_Stream, Stream)
                       StreamLoad_Boolean(i_Stream, DisplayAtEnd)
                   Case Else
                       Global.RALVONO.Common.Core.Common.ThrowUnrecognizedDataFormat()
               End Select

		Catch
			' Clearing on any failure leaves no half-loaded item behind. Throw then rethrows
			' the original exception.
			Clear()
               Throw
		End Try
       End Sub	' LoadFromStream

       Public Sub SaveToStream(ByVal i_Stream As Stream)

           ' This GUID must match the one LoadFromStream checks.
           StreamSave_GUID(i_Stream, New Guid("{1C0280F1-8320-4595-BA76-2B63CBD55A76}"))
           StreamSave_GUID(i_Stream, TypeID)
           StreamSave_UnicodeString(i_Stream, GroupName)
           StreamSave_UnicodeString(i_Stream, Name)
           StreamSave_UnicodeString(i_Stream, Description)
           ' Enums are written as integers and cast back on load, so their numeric values must
           ' not change.
           StreamSave_Integer(i_Stream, DisplayFormat)
           StreamSave_Integer(i_Stream, Precision)
           StreamSave_UnicodeString(i_Stream, Units)
           StreamSave_Integer(i_Stream, UnitsBeforeAfter)
           StreamSave_Boolean(i_Stream, IncludeSpace)
           StreamSave_Integer(i_Stream, GoodDirection)
           StreamSave_GUID(i_Stream, FormatID)
           StreamSave_Boolean(i_Stream, WasRun)
           StreamSave_Stream(i_Stream, Stream)
           StreamSave_Boolean(i_Stream, DisplayAtEnd)

       End Sub

   End Class

   ' Collection of task result items.
   ' {8F13D2BF-CB8D-4D32-813F-A6BBFF1C10AB}
   ' The following data is saved for each result item. 
   ' DataFormat_TaskResultItems   GUID
   ' Count                        Integer
   ' Repeat for Count items:
   '    ResultItemDataFormat      GUID
   '    ResultItemData            <data>
   Public Class TaskResultItems
	Inherits List(Of TaskResultItem)

	Private Const DataFormat_TaskResultItems As String = "{8F13D2BF-CB8D-4D32-813F-A6BBFF1C10AB}"

       Public Sub LoadFromStream(ByVal i_Stream As Stream)
           Dim DataFormat As Guid
           StreamLoad_GUID(i_Stream, DataFormat)

           Select Case DataFormat
               Case New Guid(DataFormat_TaskResultItems)
                   Dim Count As Integer
                   StreamLoad_Integer(i_Stream, Count)
                   For Index As Integer = 0 To Count - 1
                       Dim TaskResultItem As New TaskResultItem
                       ' The item is added before it loads, so if the load throws, the list keeps
                       ' a cleared item.
                       Add(TaskResultItem)
                       ' Each item reads its own format GUID before its fields.
                       TaskResultItem.LoadFromStream(i_Stream)
                   Next Index
               Case Else
                   Global.RALVONO.Common.Core.Common.ThrowUnrecognizedDataFormat()
           End Select

       End Sub

	' This routine should generally not be used.  It is
       ' included for building the Task Module Interface test.
       Public Sub SaveToStream(ByVal i_Stream As Stream)
           StreamSave_GUID(i_Stream, New Guid(DataFormat_TaskResultItems))
           StreamSave_Integer(i_Stream, Count)
           For Index As Integer = 0 To Count - 1
               Item(Index).SaveToStream(i_Stream)
           Next Index

       End Sub

   End Class
