' Replacement for the ADO library (ADODB): the ADO enumerations the program uses, with ADO's standard values.

Namespace ADODB

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdStoredProc = 4
        ' ADO's default for a new Command.
        adCmdUnknown = 8
    End Enum

    ''' <summary>
    ''' The states of a Connection or Recordset, as read from State.
    ''' </summary>
    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    ''' <summary>
    ''' The same states under the name the program imports (Imports ADODB.ConnectionStateEnum).
    ''' </summary>
    Public Enum ConnectionStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        ' ADO's default for a new Recordset.
        adLockReadOnly = 1
        adLockOptimistic = 3
    End Enum

    ''' <summary>
    ''' Column and parameter types. Besides the four the program names, it holds the ones that
    ''' Field.Type reports for the other column types of the database.
    ''' </summary>
    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adBoolean = 11
        adBigInt = 20
        adChar = 129
        adNumeric = 131
        adDBDate = 133
        adDBTime = 134
        adDBTimeStamp = 135
        adVarChar = 200
        adLongVarChar = 201
        adVarBinary = 204
        adLongVarBinary = 205
    End Enum

    Public Enum ExecuteOptionEnum
        adOptionUnspecified = -1
    End Enum

    Public Enum FieldAttributeEnum
        adFldUnspecified = -1
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

End Namespace
