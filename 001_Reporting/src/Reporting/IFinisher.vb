' One completion hook that implementing classes run through Finish.
Namespace Reporting
    Friend Interface IFinisher
        Sub Finish()
    End Interface
End Namespace
