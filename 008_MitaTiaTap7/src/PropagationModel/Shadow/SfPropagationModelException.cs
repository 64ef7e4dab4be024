using System;

namespace MitaTia.Tap7.PropagationModel.Shadow {
	/// <summary>
	/// シャドーイング伝搬損計算モジュール専用の例外クラスです。
	/// </summary>
	public class SfPropagationModelException : PropagationModelException {

		/// <summary>
		/// SfPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		public SfPropagationModelException() { }

		/// <summary>
		/// 指定したエラー メッセージを使用して、SfPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="message">例外に設定するメッセージ</param>
		public SfPropagationModelException(string message) : base(message) { }

		/// <summary>
		/// 指定したエラー メッセージとこの例外の原因である内部例外への参照を使用して、SfPropagationModelException クラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="message">例外に設定するメッセージ</param>
		/// <param name="inner">内部例外</param>
		public SfPropagationModelException(string message, Exception inner) : base(message, inner) { }
	}
}
