''' <summary>
''' Keeps elements in a serializable string-keyed dictionary built on DictionaryBase, either under
''' caller-supplied keys or under keys drawn from a Random seeded with the current seconds of the
''' minute (0–59). Key generation loops until it finds an unused key. Because the Random field is
''' not serialized, generatekey recreates it when a deserialized copy first needs a key. Removing by
''' value copies every element not equal to the value into a Collection, clears the dictionary and
''' re-adds the survivors with freshly generated keys, so their old keys stop working. Contains by
''' value and remove by value scan linearly with Equals, and To_IList copies the values in
''' dictionary enumeration order.
''' </summary>
<System.Serializable()> _
Public Class Serial_Collection(Of ElementType)
    Inherits System.Collections.DictionaryBase


    <System.NonSerialized()> Protected m_SystemRandom As System.Random

    Public Sub New()
        m_SystemRandom = New System.Random(DateTime.Now.TimeOfDay.Seconds)
    End Sub


    Public Overloads Sub add(ByVal value As ElementType, ByVal key As String)

        Dictionary.Add(key, value)
    End Sub

    Public Overloads Sub remove(ByVal value As ElementType)
        Dim col As New Collection
        Dim val As ElementType
        For Each val In Values()
            If Not val.Equals(value) Then
                col.Add(val)
            End If
        Next
        Clear()

        For Each val In col
            add(val)

        Next

    End Sub
    Public Overloads Function add(ByVal value As ElementType) As String
        add = generatekey()

        Do While Dictionary.Contains(add)
            add = generatekey()
        Loop

        Dictionary.Add(add, value)
        Return add

    End Function

    Public Function generatekey() As String
        ' Mono's Random is not serializable, so a deserialized copy (undo buffer) makes a new one.
        If m_SystemRandom Is Nothing Then m_SystemRandom = New System.Random(DateTime.Now.TimeOfDay.Seconds)
        generatekey = m_SystemRandom.Next.ToString
        Do While Contains(generatekey)

            generatekey = m_SystemRandom.Next.ToString
        Loop
    End Function

    Public Function Item(ByVal key As String) As ElementType
        Return CType(Dictionary.Item(key), ElementType)
    End Function

    Public Function Values() As System.Collections.ICollection
        Values = Dictionary.Values

    End Function


    Public Overridable Overloads Sub remove(ByVal Key As String)
        Dictionary.Remove(Key)


    End Sub

    Public Overridable Overloads Function Contains(ByVal Key As String) As Boolean
        Return Dictionary.Contains(Key)


    End Function

    Public Overloads Function Contains(ByVal value As ElementType) As Boolean
        Dim val As ElementType
        For Each val In Values()
            If val.Equals(value) Then
                Contains = True

                Exit Function
            End If
        Next
        Return False
    End Function


    Public Overridable Function To_IList() As System.Collections.IList
        To_IList = New System.Collections.ArrayList
        Dim val As Object

        For Each val In Dictionary.Values
            To_IList.Add(val)
        Next

    End Function


End Class
