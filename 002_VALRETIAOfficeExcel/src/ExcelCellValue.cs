using System;

namespace VALRETIA.Office.Excel {
	public class ExcelCellValue {
		/// <summary>
		/// Testo della cella nel foglio Excel
		/// </summary>
		public string CellText { get; set; }

		/// <summary>
		/// Restituisce true se il testo dentro la cella è stringa, false se è numerico
		/// </summary>
		public bool IsText { get; set; }

		/// <summary>
		/// Restituisce true se la cella contiene un errore
		/// </summary>
		public bool ValueError { get; set; }

		/// <summary>
		/// IsText and ValueError start false, so a new cell counts as numeric until set.
		/// </summary>
		public ExcelCellValue(string initText) {
			CellText = initText;
		}

		public override string ToString() {
			if (ValueError)
				return "Cell Error";
			// "T" marks text and "Z" numeric, so a number 12 reads '12' (Z); ValueError takes
			// precedence and hides the text.
			return String.Format("'{0}' ({1})", CellText, IsText ? "T" : "Z");
		}
	}
}
