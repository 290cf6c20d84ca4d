' Enumerations of the autoprovisioning editor that the queries store as integers.
Namespace AutoprovConsts
    Public Enum Polls
        PollOverview = 0
        Poll1 = 1
        Poll2 = 2
        Poll3 = 3
        Poll4 = 4
    End Enum

    Public Enum fetchUrlSequence
        [Default] = 0
    End Enum

    Public Enum ParamsTypes
        System = 1
        ContextParams = 2
        Service = 3
        pAccount = 4
        pGroup = 5
    End Enum

    Public Enum MessageTypes
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum

    Public Enum FormType
        Message = 0
    End Enum

    ''' <summary>What a message goes to (Helpers.RadWindow's showMessageEditor).</summary>
    Public Enum enuContactsType
        scheme = 0
    End Enum

    Public Enum RequestType
        requestTermination = 1
    End Enum
End Namespace
