''' <summary>
''' Declares named Integer command codes as Public constants in a module, so any code in the project
''' can use them by name, without qualification, instead of bare numbers. The values fall into
''' separate numeric groups and all are distinct, so each code value maps back to at most one name.
''' Being Const, each is fixed at compile time, so there is no shared state or call order to manage.
''' </summary>
Module commands

    ''' <summary>
    ''' This group uses values from 66 to 119, above every code in the groups below, which run from
    ''' 10 to 61.
    ''' </summary>
    Public Const INPUT_COMMAND_HELLO As Integer = 104
    Public Const INPUT_COMMAND_ERASE_BOOT_SECTOR As Integer = 66
    Public Const INPUT_COMMAND_OK As Integer = 90
    Public Const INPUT_COMMAND_SYNC_1 As Integer = 80
    Public Const INPUT_COMMAND_SYNC_2 As Integer = 69
    Public Const INPUT_COMMAND_COMM_VERSION As Integer = 105
    Public Const INPUT_COMMAND_ERASE_FLASH As Integer = 101
    Public Const INPUT_COMMAND_WRITE_FLASH_SETUP As Integer = 119
    Public Const INPUT_COMMAND_WRITE_FLASH As Integer = 87
    Public Const INPUT_COMMAND_REBOOT As Integer = 82

    Public Const INPUT_COMMAND_READ_REALTIME As Integer = 10
    Public Const INPUT_COMMAND_SAVE_DATA As Integer = 11
    Public Const INPUT_COMMAND_READ_REALTIME_SENSORS As Integer = 12
    ''' <summary>
    ''' Read and write codes are paired so the write code is the read code plus one: READ_CONFIG 13
    ''' gives WRITE_CONFIG 14, and the same step holds for data acq, stages 1 to 5, user, water meth
    ''' and wheelie.
    ''' </summary>
    Public Const INPUT_COMMAND_READ_CONFIG As Integer = 13
    Public Const INPUT_COMMAND_WRITE_CONFIG As Integer = 14
    Public Const INPUT_COMMAND_READ_DATA_ACQ As Integer = 15
    Public Const INPUT_COMMAND_WRITE_DATA_ACQ As Integer = 16

    Public Const INPUT_COMMAND_READ_STAGE_1 As Integer = 20
    Public Const INPUT_COMMAND_WRITE_STAGE_1 As Integer = 21
    Public Const INPUT_COMMAND_READ_STAGE_2 As Integer = 22
    Public Const INPUT_COMMAND_WRITE_STAGE_2 As Integer = 23
    Public Const INPUT_COMMAND_READ_STAGE_3 As Integer = 24
    Public Const INPUT_COMMAND_WRITE_STAGE_3 As Integer = 25
    Public Const INPUT_COMMAND_READ_USER As Integer = 28
    Public Const INPUT_COMMAND_WRITE_USER As Integer = 29
    Public Const INPUT_COMMAND_READ_DATA_ACQ_DIRECTORY As Integer = 40
    Public Const INPUT_COMMAND_READ_DATA_ACQ_PAGE As Integer = 41
    Public Const INPUT_COMMAND_READ_DATA_ACQ_HEADER As Integer = 43
    Public Const INPUT_COMMAND_DATA_ACQ_ERASE As Integer = 44
    Public Const INPUT_COMMAND_READ_DATA_ACQ_FILE_LIST As Integer = 45

    Public Const INPUT_COMMAND_RESET_OVER_CURRENT As Integer = 30
    Public Const INPUT_COMMAND_DIAGNOSTIC_MODE As Integer = 31
    Public Const INPUT_COMMAND_READ_REALTIME_2 As Integer = 32

    Public Const INPUT_COMMAND_READ_STAGE_4 As Integer = 50
    Public Const INPUT_COMMAND_WRITE_STAGE_4 As Integer = 51
    Public Const INPUT_COMMAND_READ_STAGE_5 As Integer = 52
    Public Const INPUT_COMMAND_WRITE_STAGE_5 As Integer = 53
    Public Const INPUT_COMMAND_READ_WATER_METH As Integer = 54
    Public Const INPUT_COMMAND_WRITE_WATER_METH As Integer = 55
    Public Const INPUT_COMMAND_READ_WHEELIE As Integer = 56
    Public Const INPUT_COMMAND_WRITE_WHEELIE As Integer = 57
    Public Const INPUT_COMMAND_MANAGE_TUNE As Integer = 58
    Public Const INPUT_COMMAND_TEST As Integer = 59
    Public Const INPUT_COMMAND_READ_FRAM_ARRAY As Integer = 60
    Public Const INPUT_COMMAND_RESET As Integer = 61

End Module
