' Stands in for Microsoft ActiveX Data Objects (ADODB), a COM library that cannot run here.
' Members the eLeave code calls only; numeric values are ADO's own.

Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
End Enum

Public Enum CommandTypeEnum
    adCmdText = 1
    adCmdStoredProc = 4
    adCmdUnknown = 8
End Enum

Public Enum DataTypeEnum
    adInteger = 3
    adDouble = 5
    adDate = 7
    adBoolean = 11
    adChar = 129
    adVarChar = 200
    adVarWChar = 202
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
    adParamOutput = 2
    adParamInputOutput = 3
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum
