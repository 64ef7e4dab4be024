using System;

namespace MitaTia.Tap7.Study.Radial
{
   /// <summary>
   /// Exception thrown when a Radial study job is misconfigured
   /// </summary>
   public class RadialStudyJobParameterException : StudyJobException
   {

      public RadialStudyJobParameterException()
      { }

      public RadialStudyJobParameterException(string message) : base(message) { }

      /// <summary>
      /// Keeps the underlying failure as InnerException when wrapping another error.
      /// </summary>
      public RadialStudyJobParameterException(string message, Exception inner) : base(message, inner) { }

   }
}
