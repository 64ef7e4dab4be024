using System;
using MitaTia.Tap7.Common;

namespace MitaTia.Tap7.StudyEngine
{

   /// <summary>
   /// Exception thrown when parsing farm responses or errors. 
   /// </summary>
   public class StudyEngineClientException : Tap7Exception
   {
      /// <summary>
      /// No constructor sets Status. It keeps its default value unless a caller assigns it after
      /// construction.
      /// </summary>
      public StudyEngineClientException()
      { }

      public StudyEngineClientException(string message) : base(message) { }

      public StudyEngineClientException(string message, Exception inner) : base(message, inner) { }

      /// <summary>
      /// Error status returned from the StudyEngineClient
      /// </summary>
      public StudyEngineClientStatus Status { get; set; }
   }
}
