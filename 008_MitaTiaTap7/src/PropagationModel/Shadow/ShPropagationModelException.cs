using System;

namespace MitaTia.Tap7.PropagationModel.Shadow {
	/// <summary>
	/// Shadowing伝搬損計算専用の例外クラスです。
	/// </summary>
	public class ShPropagationModelException : PropagationModelException {

		/// <summary>
		/// ShPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		public ShPropagationModelException() { }

		/// <summary>
		/// 指定したエラー メッセージを使用して、ShPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="message">例外に設定するメッセージ</param>
		public ShPropagationModelException(string message) : base(message) { }

		/// <summary>
		/// 指定したエラー メッセージとこの例外の原因である内部例外への参照を使用して、ShPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="message">例外に設定するメッセージ</param>
		/// <param name="inner">内部例外</param>
		public ShPropagationModelException(string message, Exception inner) : base(message, inner) { }
	}
}
