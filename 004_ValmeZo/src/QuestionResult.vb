''' <summary>
''' Answers to a question, numbered 0 to 2: Yes, No, Cancel.
''' </summary>
Public Enum QuestionResult
    Yes
    No
    Cancel
End Enum
