''' <summary>
''' Immutable event-type record set through the constructor, exposing the name as Descrizione and
''' whether the event carries a sensor.
''' </summary>
Public Class ClTipoEvento
	Dim m_numero As Integer
	Dim m_nome As String
	Dim m_ha_sensore As Boolean

	Public Sub New(ByVal numero as integer, ByVal nome As String, ByVal ha_sensore As Boolean)
		m_numero = numero
		m_nome = nome
		m_ha_sensore = ha_sensore
	End Sub

	Public ReadOnly Property Descrizione() As String
		Get
			Return m_nome
		End Get
	End Property

	Public ReadOnly Property Ha_Sensore() As Boolean
		Get
			Return m_ha_sensore
		End Get
	End Property
End Class
