' Tags properties with integer values per category (display, constraints, rainfall data and
' results for system properties; identity, sub-basin, manhole, sewer and results for element
' properties) and provides helpers that use those values. A caller passes a
' PropertyDescriptorCollection to removeSystemZeros or removeElementZeros, which keeps only the
' properties whose value for the chosen category is above zero. The caller then orders that array
' with SortSystem or SortElement by the same value. Both paths locate the attribute through the
' matching get function and reorder entries with swapDescriptors. A value of zero or less
' therefore leaves a property out of that category's list.
Imports System.ComponentModel
Public Module CustomAttributes

    ''' <summary>
    ''' Exchanges two entries of the array in place; both indices must lie within its bounds.
    ''' </summary>
    Public Sub swapDescriptors(ByRef vals() As PropertyDescriptor, ByRef index1 As Integer, ByRef index2 As Integer)
        Dim here As PropertyDescriptor
        here = vals(index1)
        vals(index1) = vals(index2)
        vals(index2) = here
    End Sub

#Region "SystemIndices Group"
    ''' <summary>
    ''' Carries four integers, one per dataIndexType member; a value above zero keeps the property
    ''' in removeSystemZeros, and the value orders it in SortSystem.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All)>
    Public Class CustomSystemIndices
        Inherits System.Attribute
        Private indices() As dataIndexType

#Region "Constructors"
        Public Sub New(ByVal Display As Integer, ByVal constraints As Integer, ByVal rainfall As Integer, ByVal results As Integer)

            ' Upper bound 3 gives four slots, 0 to 3, one per enum member; the array is typed as
            ' the Integer-backed enum but holds plain integers.
            ReDim indices(3)
            Me.indices(dataIndexType.Display) = Display
            Me.indices(dataIndexType.Constraints) = constraints
            Me.indices(dataIndexType.RainfallData) = rainfall
            Me.indices(dataIndexType.Results) = results

        End Sub

#End Region

#Region "Indexers"
        Public Enum dataIndexType As Integer
            Display = 0
            Constraints = 1
            RainfallData = 2
            Results = 3
        End Enum

        ''' <summary>
        ''' Default property, so an instance reads as attr(dataIndexType.Results); an argument
        ''' outside 0 to 3 throws IndexOutOfRangeException.
        ''' </summary>
        Default Public Property Index(ByVal tgtIndex As CustomSystemIndices.dataIndexType) As Integer
            Get
                Return indices(tgtIndex)
            End Get
            Set(ByVal value As Integer)
                indices(tgtIndex) = value
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Returns the first attribute whose runtime type is exactly CustomSystemIndices, so a derived
    ''' attribute type would not match; returns Nothing when the descriptor has none.
    ''' </summary>
    Public Function getSystemAttribute(ByRef prop As PropertyDescriptor) As CustomSystemIndices
        Dim attr As System.Attribute
        Dim ctrlIndex As CustomSystemIndices
        With prop
            For Each attr In .Attributes
                If attr.GetType() Is GetType(CustomSystemIndices) Then
                    ctrlIndex = attr
                    Exit For
                End If
            Next
            If ctrlIndex Is Nothing Then Return Nothing
            Return ctrlIndex
        End With
    End Function

    ''' <summary>
    ''' Keeps matching descriptors in collection order and drops those without the attribute;
    ''' returns Nothing rather than an empty array when none qualify.
    ''' </summary>
    Public Function removeSystemZeros(ByRef masterList As PropertyDescriptorCollection, ByRef Index As CustomSystemIndices.dataIndexType) As PropertyDescriptor()

        Dim tmp() As PropertyDescriptor = Nothing
        Dim count As Integer
        Dim sysAtt As CustomSystemIndices

        For count = 0 To masterList.Count - 1
            sysAtt = getSystemAttribute(masterList(count))
            If Not sysAtt Is Nothing Then
                If sysAtt.Index(Index) > 0 Then
                    If tmp Is Nothing Then
                        ReDim tmp(0)
                    Else
                        ' Grows the array by one slot per match, keeping earlier entries; for
                        ' values 2, 0, 5 the result holds the first and third descriptors.
                        ReDim Preserve tmp(tmp.Length)
                    End If
                    tmp(tmp.Length - 1) = masterList(count)
                End If
            End If

        Next

        Return tmp
    End Function

    ''' <summary>
    ''' Sorts ascending by the chosen category in place with an exchange sort, so equal values may
    ''' change order; newList must not be Nothing and every entry must carry the attribute.
    ''' </summary>
    Public Sub SortSystem(ByRef newList() As PropertyDescriptor, ByRef Index As CustomSystemIndices.dataIndexType)
        Dim count, count2 As Integer
        Dim sysAttribute, sysAttribute2 As CustomSystemIndices

        For count = 0 To newList.Length - 2
            sysAttribute = getSystemAttribute(newList(count))
            For count2 = count + 1 To newList.Length - 1
                sysAttribute2 = getSystemAttribute(newList(count2))
                If sysAttribute.Index(Index) > sysAttribute2.Index(Index) Then
                    swapDescriptors(newList, count, count2)
                    ' The smaller attribute now sits at slot count, so later comparisons use it;
                    ' e.g. [3,1,2] becomes [1,3,2], then 1 is compared with 2, not 3.
                    sysAttribute = sysAttribute2
                End If
            Next
        Next

    End Sub
#End Region

#Region "Element Indices Group"
    ''' <summary>
    ''' Same scheme as CustomSystemIndices, with five element categories.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All)>
    Public Class CustomElementIndices
        Inherits System.Attribute
        Private indices() As dataIndexType

        Public Enum dataIndexType As Integer
            Identity = 0
            SubBasin = 1
            Manhole = 2
            Sewer = 3
            Results = 4
        End Enum

        Public Sub New(ByVal identity As Integer, ByVal subBasin As Integer, ByVal manhole As Integer, ByVal sewer As Integer, ByVal results As Integer)

            ' The five enum values occupy slots 0 to 4.
            ReDim indices(5)
            Me.indices(dataIndexType.Identity) = identity
            Me.indices(dataIndexType.SubBasin) = subBasin
            Me.indices(dataIndexType.Manhole) = manhole
            Me.indices(dataIndexType.Sewer) = sewer
            Me.indices(dataIndexType.Results) = results
        End Sub

        Default Public Property Index(ByVal tgtIndex As CustomElementIndices.dataIndexType) As Integer
            Get
                Return indices(tgtIndex)
            End Get
            Set(ByVal value As Integer)
                indices(tgtIndex) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Matches only the exact CustomElementIndices type and returns Nothing when the descriptor has
    ''' none.
    ''' </summary>
    Public Function getElementAttribute(ByRef prop As PropertyDescriptor) As CustomElementIndices
        Dim attr As System.Attribute
        Dim ctrlIndex As CustomElementIndices
        With prop
            For Each attr In .Attributes
                If attr.GetType() Is GetType(CustomElementIndices) Then
                    ctrlIndex = attr
                    Exit For
                End If
            Next
            If ctrlIndex Is Nothing Then Return Nothing
            Return ctrlIndex
        End With
    End Function

    ''' <summary>
    ''' Keeps descriptors whose element value for Index is above zero, in collection order; returns
    ''' Nothing when none qualify.
    ''' </summary>
    Public Function removeElementZeros(ByRef masterList As PropertyDescriptorCollection, ByRef Index As CustomElementIndices.dataIndexType) As PropertyDescriptor()

        Dim tmp() As PropertyDescriptor = Nothing
        Dim count As Integer
        Dim sysAtt As CustomElementIndices

        For count = 0 To masterList.Count - 1
            sysAtt = getElementAttribute(masterList(count))
            If Not sysAtt Is Nothing Then
                If sysAtt.Index(Index) > 0 Then
                    If tmp Is Nothing Then
                        ReDim tmp(0)
                    Else
                        ReDim Preserve tmp(tmp.Length)
                    End If
                    tmp(tmp.Length - 1) = masterList(count)
                End If
            End If

        Next

        Return tmp
    End Function

    ''' <summary>
    ''' Ascending exchange sort by the element category, with the same preconditions as SortSystem:
    ''' a non-Nothing array whose every entry carries the attribute.
    ''' </summary>
    Public Sub SortElement(ByRef newList() As PropertyDescriptor, ByRef Index As CustomElementIndices.dataIndexType)
        Dim count, count2 As Integer
        Dim sysAttribute, sysAttribute2 As CustomElementIndices

        For count = 0 To newList.Length - 2
            sysAttribute = getElementAttribute(newList(count))
            For count2 = count + 1 To newList.Length - 1
                sysAttribute2 = getElementAttribute(newList(count2))
                If sysAttribute.Index(Index) > sysAttribute2.Index(Index) Then
                    swapDescriptors(newList, count, count2)
                    sysAttribute = sysAttribute2
                End If
            Next
        Next
    End Sub
#End Region

End Module
