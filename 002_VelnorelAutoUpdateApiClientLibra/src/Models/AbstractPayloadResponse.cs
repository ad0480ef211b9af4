/*
 * Defines the common response envelope of success flag, error message and validation errors, with
 * a generic subclass adding a typed Result.
 */
using System.Collections.Generic;


namespace Velnorel.AutoUpdate.ApiClient.Library.Models
{
    public class AbstractPayloadResponse
    {
        public bool Success { get; set; }

        public string ErrorMessage { get; set; }

        public IEnumerable<ValidationError> ValidationErrors { get; set; }

        public AbstractPayloadResponse()
        {
            // Success starts false, so a response that never sets it reads as failed.
            Success = false;
        }
    }

    public class AbstractPayloadResponse<T> : AbstractPayloadResponse
        where T : class
    {
        public T Result { get; set; }
    }


    public class ValidationError
    {
        public string PropertyName { get; set; }

        public string ErrorMessage { get; set; }
    }
}
