''' <summary>
''' Codes for value types, mostly ten apart with zero as unknown; enTypeCategory uses powers of two,
''' so categories can combine bitwise.
''' </summary>
Public Enum enType
	_unKnown = 0
	_boolean = 10

	_sByte = 20
	_int16 = 30
	_int32 = 40
	_int64 = 50

	_byte = 60
	_UInt16 = 70
	_UInt32 = 80
	_UInt64 = 90

	_single = 100
	_double = 100
	_decimal = 120
	_char = 130	' per far felice clsDB
	_string = 140
	_datetime = 150
	_binary = 160
End Enum

Public Enum enTypeCategory
	booleano = 1
	numeroIntero = 2
	numeroDecimale = 4
	data = 8
	testo = 16
	binario = 32
End Enum
