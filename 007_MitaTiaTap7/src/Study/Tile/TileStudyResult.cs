/*
 * Holds the outcome of a tile study: the job, the tile definition, the path results, and the
 * grid's row and column counts with its spacing in both metres and degrees. Every value is stored
 * as given, without checks or copying.
 */
namespace MitaTia.Tap7.Study.Tile {

	using System.Collections.Generic;

	public class TileStudyResult : ITileStudyResult, IStudyResult {

		/// <summary>
		/// The arguments arrive rows before columns, with the metre steps ahead of the degree
		/// steps; each is assigned to its same-named property.
		/// </summary>
		public TileStudyResult( IStudyJobParameters job, ITileDefinition tile, IList<IStudyPathResult> results, int numRows, int numCols, double horizStep_m, double vertStep_m, double horizStep_deg, double vertStep_deg ) {
			Job = job;
			Tile = tile;
			Results = results;
			NumColumns = numCols;
			NumRows = numRows;
			HorizontalStep_deg = horizStep_deg;
			HorizontalStep_m = horizStep_m;
			VerticalStep_deg = vertStep_deg;
			VerticalStep_m = vertStep_m;
		}

		public IStudyJobParameters Job {
			get;
			private set;
		}

		public ITileDefinition Tile {
			get;
			private set;
		}

		public double HorizontalStep_m {
			get;
			private set;
		}

		public double VerticalStep_m {
			get;
			private set;
		}

		public double HorizontalStep_deg {
			get;
			private set;
		}

		public double VerticalStep_deg {
			get;
			private set;
		}

		public int NumRows {
			get;
			private set;
		}

		public int NumColumns {
			get;
			private set;
		}

		public IList<IStudyPathResult> Results {
			get;
			private set;
		}
	}
}
