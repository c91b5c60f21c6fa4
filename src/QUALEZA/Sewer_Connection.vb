''' <summary>
''' Pairs each sewer with its upstream and downstream manholes and keys these pairs by sewer ID in a
''' nested dictionary. Either end may be set first; the first call creates the pair with the other
''' end Nothing.
''' </summary>
Public Class Sewer_Connection
	
	Public Upstream As QUALEZASystem.ManholeSewer
	Public Downstream As QUALEZASystem.ManholeSewer
	
	Public Sub New()
		Me.Upstream = Nothing
		Me.Downstream = Nothing
	End Sub
	
	''' <summary>
	''' Downstream comes first, the reverse of the field order, and SetDownstream and SetUpstream
	''' rely on this when creating a half-filled pair.
	''' </summary>
	Public Sub New(ByVal NewDownstream As QUALEZASystem.ManholeSewer, ByVal NewUpstream  As QUALEZASystem.ManholeSewer)
		Me.Upstream = NewUpstream
		Me.Downstream = NewDownstream
	End Sub
	
	Public Class Sewer_Connection_Dictionary
		Inherits System.Collections.DictionaryBase
		
		Sub Add(ByVal SewerID As Integer, ByVal NewConnection As Sewer_Connection)
			' A SewerID already present throws, whereas SetUpstream and SetDownstream update the
			' existing pair.
			MyBase.Dictionary.Add(SewerID, NewConnection)
		End Sub
		
		ReadOnly Property Links() As System.Collections.ICollection
			Get
				Links = MyBase.Dictionary.Values
			End Get
		End Property
		
		Sub SetDownstream(ByVal SewerID As Integer, ByVal Manhole As  QUALEZASystem.ManholeSewer)
			With Dictionary
				If .Contains(SewerID) Then
					CType(.Item(SewerID), Sewer_Connection).Downstream = Manhole
				Else
					.Add(SewerID, New Sewer_Connection(Manhole,  Nothing))
				End If
				
			End With
			
		End Sub
		
		Sub SetUpstream(ByVal SewerID As Integer, ByVal Manhole As QUALEZASystem.ManholeSewer)
			With Dictionary
				If .Contains(SewerID) Then
					CType(.Item(SewerID), Sewer_Connection).Upstream = Manhole
				Else
					.Add(SewerID, New Sewer_Connection(Nothing, Manhole))
				End If
			End With
			
		End Sub
		
		Function GetConnection(ByVal SewerID As Integer) As Sewer_Connection
			' An unknown SewerID returns Nothing rather than raising an error.
			Return CType(Dictionary.Item(SewerID), Sewer_Connection)
		End Function
	End Class
	
End Class
