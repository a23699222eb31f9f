namespace PELTENOR.Shared
{
    /// <summary>
    /// The outcome of a command: success, or a failure with a message and a failure code. A
    /// NothingToDo result is not a success; callers test IsNothingToDo to tell it from an error.
    /// </summary>
    public class OperationResult
    {
        public bool Success { get; private set; }

        public string Message { get; private set; }

        public string FailureCode { get; set; }

        public bool IsNothingToDo => FailureCode == nameof(GeneralFailureCodes.NothingToDo);

        public static OperationResult Ok(string message = "") => new OperationResult { Success = true, Message = message };

        public static OperationResult Fail(string message, string failureCode = nameof(GeneralFailureCodes.UnknownError))
            => new OperationResult { Message = message, FailureCode = failureCode };

        public static OperationResult InvalidParameters(string message) => Fail(message, nameof(GeneralFailureCodes.InvalidParameters));

        public static OperationResult FileDoesNotExist(string filePath)
            => Fail("File does not exist: " + filePath, nameof(GeneralFailureCodes.FileDoesNotExist));

        public static OperationResult NothingToDo(string message) => Fail(message, nameof(GeneralFailureCodes.NothingToDo));
    }
}
