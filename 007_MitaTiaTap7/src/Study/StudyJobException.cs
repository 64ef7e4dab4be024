namespace MitaTia.Tap7.Study 
{
    using System;
    using MitaTia.Tap7.Common;

    /// <summary>
    /// 学習処理の例外
    /// </summary>
    public class StudyJobException : Tap7Exception 
    {
        /// <summary>
        /// Implicitly calls the parameterless Tap7Exception constructor, so no message or inner
        /// exception is set here; use the overloads below when the learning-job failure's
        /// description or cause is known.
        /// </summary>
        public StudyJobException() 
        {
        }

        /// <summary>
        /// 例外のメッセージを指定して、
        /// <see cref="StudyJobException"/>クラスのインスタンスを初期化します。 
        /// </summary>
        /// <param name="message">例外を説明するメッセージ。 </param>
        public StudyJobException(string message) 
            : base(message) 
        {
        }

        /// <summary>
        /// 指定したメッセージとエラーの原因である例外を参照して、
        /// <see cref="StudyJobException"/>クラスのインスタンスを初期化します。
        /// </summary>
        /// <param name="message">例外を説明するメッセージ。 </param>
        /// <param name="inner">現在の例外の原因である例外。 メッセージに内部例外情報が含まれていない場合、パラメータは null 参照 (Visual Basic では Nothing) になります。 </param>
        public StudyJobException(string message, Exception inner) 
            : base(message, inner) 
        {
        }
    }
}
