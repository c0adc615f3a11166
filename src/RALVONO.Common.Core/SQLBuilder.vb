' Builds SQL text by appending space-prefixed fragments to one StringBuilder. Fragments can be
' grouped in a block, which puts a leading keyword before its first item and a separator (comma,
' AND or OR) before each later item. Callers open a block with a Begin method, Append items, then
' close it with the matching End method before calling ToString. Blocks cannot nest.
Imports System.Text

''' ************************************************************************
''' <summary>
''' Helper for building SQL statements from blocks of separated items.
''' </summary>
''' ************************************************************************
Public Class SQLBuilder

    Private m_StringBuilder As StringBuilder
    Private m_InBlock As Boolean
    ''' <summary>
    ''' True until the current block's first item is written, and decides whether an item is
    ''' preceded by the begin value or by a separator.
    ''' </summary>
    Private m_IsFirstBlockItem As Boolean
    Private m_BlockType As BlockType
    Private m_BeginBlockValue As String

    Public Enum BlockType As Integer
        ltNone = 0
        ltComma = 1
        ltAND = 2
        ltOR = 3
    End Enum

    Public Sub New()
        m_StringBuilder = New StringBuilder()
    End Sub

    Public Sub Clear()
        m_StringBuilder.Length = 0
    End Sub

    Public Sub Append(ByVal Value As String)
        If m_InBlock Then
            ' Example: BeginWhere followed by Append "a=1" and Append "b=2" yields " WHERE a=1 AND
            ' b=2"; the first item gets the begin value and the second gets the AND separator.
            If Not m_IsFirstBlockItem Then
                Select Case m_BlockType
                    Case BlockType.ltNone
                    Case BlockType.ltComma
                        m_StringBuilder.Append(",")
                    Case BlockType.ltAND
                        m_StringBuilder.Append(" AND")
                    Case BlockType.ltOR
                        m_StringBuilder.Append(" OR")
                    Case Else
                        Throw New ApplicationException("P926")
                End Select
            Else
                If m_BeginBlockValue <> String.Empty Then
                    m_StringBuilder.Append(" " & m_BeginBlockValue)
                End If
                m_IsFirstBlockItem = False
            End If
        End If

        m_StringBuilder.Append(" " & Value)
    End Sub

    Public Sub BeginBlock(ByVal i_Value As String, ByVal i_BlockType As BlockType)
        If m_InBlock Then
            ' Only one block may be open at a time, so a second Begin before End throws.
            Throw New ApplicationException("P926")
        End If

        m_BeginBlockValue = i_Value
        m_InBlock = True
        m_BlockType = i_BlockType
        m_IsFirstBlockItem = True
    End Sub

    Public Sub EndBlock(Optional ByVal i_Value As String = "")
        ' The block is closed before Append so the closing value gets no separator. That value is
        ' written only if the block received an item, so an empty block leaves no text; for
        ' example, BeginValues then EndValues adds nothing.
        m_InBlock = False
        If Not m_IsFirstBlockItem And Not (i_Value = String.Empty) Then
            Append(i_Value)
        End If
    End Sub

    Public Sub BeginList(Optional ByVal i_Value As String = "")
        BeginBlock(i_Value, BlockType.ltComma)
    End Sub

    Public Sub EndList(Optional ByVal i_Value As String = "")
        EndBlock(i_Value)
    End Sub

    Public Sub BeginValues()
        BeginBlock("VALUES (", BlockType.ltComma)
    End Sub

    Public Sub EndValues()
        EndBlock(")")
    End Sub

    Public Sub BeginSet()
        BeginBlock("SET", BlockType.ltComma)
    End Sub

    Public Sub EndSet()
        EndBlock("")
    End Sub

    Public Sub BeginWhere()
        BeginBlock("WHERE", BlockType.ltAND)
    End Sub

    Public Sub EndWhere()
        EndBlock("")
    End Sub

    Public Sub BeginFilter()
        BeginBlock(String.Empty, BlockType.ltAND)
    End Sub

    Public Sub EndFilter()
        EndBlock("")
    End Sub

    Public Sub AppendGUIDEualityTest(ByVal i_Parameter As String, ByVal i_ID As Guid)
        ' An ID equal to ZeroGUID() becomes an IS NULL test; any other ID is compared with =
        ' against the text PrepareGUIDForDB returns.
        If i_ID <> RALVONO.Common.Base.Common.ZeroGUID() Then
            Append(i_Parameter & "=" & RALVONO.Common.Base.Common.PrepareGUIDForDB(i_ID, RALVONO.Common.Base.Common.enmPrepareGUIDForDB.Zero))
        Else
            Append(i_Parameter & " IS NULL")
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' The text cannot be read while a block is still open.
        If m_InBlock Then
            Throw New ApplicationException("P926")
        End If

        Return m_StringBuilder.ToString()
    End Function

End Class
