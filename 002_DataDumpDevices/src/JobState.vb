''' <summary>
''' States a FileHashJob reports through JobReport.State. The job sends one name of each pair
''' and the main form handles the other, so both names of a pair hold the same value.
''' </summary>
Friend Enum JobState As Integer
    Begin = 0
    Started = Begin
    ''' <summary>Sent after each block, with the source position reached.</summary>
    Delete = 1
    Progress = Delete
    ''' <summary>Sent once a second while the job runs; the form then shows the last block.</summary>
    Tick = 2
    DataAvailable = Tick
    Complete = 3
    Completed = Complete
    Cancel = 4
    Cancelled = Cancel
    Failed = 5
End Enum
