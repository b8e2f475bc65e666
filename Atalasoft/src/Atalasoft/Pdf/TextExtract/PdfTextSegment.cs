/*
 * Describes a run of text characters by a start index and a count, set through an internal
 * constructor.
 */
using System;

namespace Atalasoft.Pdf.TextExtract
{
	public class PdfTextSegment
	{
		private int firstChar;
		private int length;

		public int Index
		{
			get { return firstChar; }
		}
		public int Count
		{
			get { return length; }
		}

		internal PdfTextSegment(int index, int count)
		{
			firstChar = index;
			length = count;
		}
	}
}
