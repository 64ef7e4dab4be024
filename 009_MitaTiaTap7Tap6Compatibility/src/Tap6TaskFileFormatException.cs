namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// tap6のタスクファイル(*.act)フォーマットエラーの場合に発生する例外
    /// </summary>
    public class Tap6TaskFileFormatException : Common.Tap7Exception
    {

        /// <summary>
        /// Tap6TaskFileFormatExceptionクラスの新しいインスタンスを初期化します
        /// </summary>
        public Tap6TaskFileFormatException() { }

        /// <summary>
        /// 指定したエラー メッセージを使用して、Tap6TaskFileFormatExceptionクラスの新しいインスタンスを初期化します
        /// </summary>
        /// <param name="message">例外の原因を説明するエラー メッセージ</param>
        public Tap6TaskFileFormatException(string message)
            : base(message) { }

        /// <summary>
        /// 指定したエラー メッセージと、この例外の原因となった内部例外への参照を使用して、Tap6TaskFileFormatExceptionクラスの新しいインスタンスを初期化します
        /// </summary>
        /// <param name="message">例外の原因を説明するエラー メッセージ</param>
        /// <param name="inner">現在の例外の原因となったメッセージを含む例外。inner パラメーターが null でない場合は、現在の例外が発生したときに catch ブロック内で内部例外が処理されます </param>
        public Tap6TaskFileFormatException(string message, System.Exception inner)
            : base(message, inner) { }
    }
}
