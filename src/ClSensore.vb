''' <summary>
''' Holds one sensor's configuration (scale limits, three thresholds with matching outputs and
''' weights, zone, flags) and its live reading and alarm state as public fields, with no behaviour
''' of its own.
''' </summary>
Public Class ClSensore
	Public Nome as String
	Public Unita As String
	Public Tipo As Integer
	Public FsMin As Single
	Public FsMax As Single
	''' <summary>
	''' Upper bound 2 in Visual Basic gives three elements, indices 0 to 2.
	''' </summary>
	Public Soglie(2) As Single
	Public Uscite(2) As Integer
	Public FaultOut As Integer
	Public Peso(2) As Integer
	Public Zona As Integer
	Public AbilFlag As Integer
	Public Configurato As Boolean
	Public NumIndicatore As Integer

	Public Stato As Integer
	Public Valore As Single
       Public LastSample As Integer
       Public LastPoll As Long
	Public Allarmato As Integer

	' I tre stati che GetMultiValore segna come Allarmato
	Public Enum StatoEnum
		fault = S_FAULTUNDER
		StateAlarm = S_ALARM
		offScale = S_FAULTOVER
	End Enum

	Public Enum TipoEnum
		Normale = 0
	End Enum
End Class
