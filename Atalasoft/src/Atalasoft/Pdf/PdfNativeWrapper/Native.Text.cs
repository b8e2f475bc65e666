using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Atalasoft.Pdf.PdfNativeWrapper {
	/// <summary>
	/// The text half of the binding: text pages, their characters and fonts, and search.
	/// </summary>
	internal static unsafe partial class Native {
		[DllImport(Lib)] static extern void* FPDFText_LoadPage(void* page);
		[DllImport(Lib)] static extern void FPDFText_ClosePage(void* textPage);
		[DllImport(Lib)] static extern int FPDFText_CountChars(void* textPage);
		[DllImport(Lib)] static extern uint FPDFText_GetUnicode(void* textPage, int index);
		[DllImport(Lib)] static extern int FPDFText_IsGenerated(void* textPage, int index);
		[DllImport(Lib)] static extern int FPDFText_GetCharIndexAtPos(void* textPage, double x, double y, double xTolerance, double yTolerance);
		[DllImport(Lib)] static extern double FPDFText_GetFontSize(void* textPage, int index);
		[DllImport(Lib)] static extern void* FPDFText_GetTextObject(void* textPage, int index);
		[DllImport(Lib)] static extern void* FPDFTextObj_GetFont(void* textObject);
		[DllImport(Lib)] static extern nuint FPDFFont_GetBaseFontName(void* font, byte* buffer, nuint length);
		[DllImport(Lib)] static extern int FPDFFont_GetAscent(void* font, float fontSize, float* ascent);
		[DllImport(Lib)] static extern int FPDFFont_GetDescent(void* font, float fontSize, float* descent);
		// flags is a C unsigned long: 64 bits on Linux.
		[DllImport(Lib)] static extern void* FPDFText_FindStart(void* textPage, ushort* findWhat, nuint flags, int startIndex);
		[DllImport(Lib)] static extern int FPDFText_FindNext(void* handle);
		[DllImport(Lib)] static extern int FPDFText_GetSchResultIndex(void* handle);
		[DllImport(Lib)] static extern int FPDFText_GetSchCount(void* handle);
		[DllImport(Lib)] static extern void FPDFText_FindClose(void* handle);

		/// <summary>
		/// Font names handed out by FontGetName, one native copy per distinct name, kept for the
		/// life of the process.
		/// </summary>
		static readonly Dictionary<string, IntPtr> fontNames = new Dictionary<string, IntPtr>();

		internal static void* TextPageLoad(void* page) {
			lock(Lock)
				return FPDFText_LoadPage(page);
		}

		internal static void TextPageClose(void* textPage) {
			lock(Lock)
				FPDFText_ClosePage(textPage);
		}

		internal static int TextPageGetCharCount(void* textPage) {
			lock(Lock)
				return FPDFText_CountChars(textPage);
		}

		internal static uint TextPageGetCharValue(void* textPage, int index) {
			lock(Lock)
				return FPDFText_GetUnicode(textPage, index);
		}

		/// <summary>
		/// 1 for a character the text layer made up (a space or line end between runs), else 0.
		/// </summary>
		internal static int TextPageCharIsGenerated(void* textPage, int index) {
			lock(Lock)
				return FPDFText_IsGenerated(textPage, index) == 1 ? 1 : 0;
		}

		/// <summary>
		/// The index of the character at a point in page units (origin at the bottom left), or -1
		/// when none lies within the tolerances.
		/// </summary>
		internal static int TextPageGetCharIndexFromPoint(void* textPage, double x, double y, double xTolerance, double yTolerance) {
			lock(Lock)
				return FPDFText_GetCharIndexAtPos(textPage, x, y, xTolerance, yTolerance);
		}

		internal static double TextPageGetFontSize(void* textPage, int index) {
			lock(Lock)
				return FPDFText_GetFontSize(textPage, index);
		}

		/// <summary>
		/// The font of the text object the character comes from; null for a generated character,
		/// which belongs to no text object.
		/// </summary>
		internal static void* TextPageGetFont(void* textPage, int index) {
			lock(Lock) {
				void* textObject = FPDFText_GetTextObject(textPage, index);
				return textObject == null ? null : FPDFTextObj_GetFont(textObject);
			}
		}

		/// <summary>
		/// The font's base (PostScript) name as a native string that stays valid: each distinct
		/// name is copied once and never freed. A null font gives an empty name.
		/// </summary>
		internal static sbyte* FontGetName(void* font) {
			string name = "";
			lock(Lock) {
				nuint length = font == null ? 0 : FPDFFont_GetBaseFontName(font, null, 0);
				if(length > 0) {
					byte[] buffer = new byte[(int)length];
					fixed(byte* p = buffer)
						FPDFFont_GetBaseFontName(font, p, length);
					name = System.Text.Encoding.UTF8.GetString(buffer, 0, (int)length - 1);
				}
				IntPtr copy;
				if(!fontNames.TryGetValue(name, out copy)) {
					copy = Marshal.StringToHGlobalAnsi(name);
					fontNames[name] = copy;
				}
				return (sbyte*)copy;
			}
		}

		/// <summary>
		/// The font's ascent in thousandths of the em (PDFium scales by the font size given, here
		/// 1000); 0 for a null font.
		/// </summary>
		internal static int FontGetAscent(void* font) {
			float ascent = 0;
			lock(Lock)
				FPDFFont_GetAscent(font, 1000, &ascent);
			return (int)Math.Round(ascent);
		}

		/// <summary>
		/// The font's descent in thousandths of the em, usually negative; 0 for a null font.
		/// </summary>
		internal static int FontGetDescent(void* font) {
			float descent = 0;
			lock(Lock)
				FPDFFont_GetDescent(font, 1000, &descent);
			return (int)Math.Round(descent);
		}

		/// <summary>
		/// Native memory for a search string; TextSearch takes it over and frees it.
		/// </summary>
		internal static void* Alloc(uint size) {
			return (void*)Marshal.AllocHGlobal((IntPtr)(long)size);
		}

		/// <summary>
		/// Starts a search for the zero-terminated UTF-16 text (from Alloc, freed here, as PDFium
		/// copies it) at the start index. Flag 1 matches case, flag 2 whole words. Gives the find
		/// handle standing on its first hit, or null (the handle closed) when there is none.
		/// </summary>
		internal static void* TextSearch(void* textPage, ushort* text, uint flags, int startIndex) {
			void* handle;
			lock(Lock) {
				handle = FPDFText_FindStart(textPage, text, flags, startIndex);
				if(handle != null && FPDFText_FindNext(handle) == 0) {
					FPDFText_FindClose(handle);
					handle = null;
				}
			}
			Marshal.FreeHGlobal((IntPtr)text);
			return handle;
		}

		/// <summary>
		/// The first index and count of every hit from the one the handle stands on, then closes
		/// the handle.
		/// </summary>
		internal static List<KeyValuePair<int, int>> SearchCollect(void* handle) {
			List<KeyValuePair<int, int>> hits = new List<KeyValuePair<int, int>>();
			lock(Lock) {
				do {
					hits.Add(new KeyValuePair<int, int>(FPDFText_GetSchResultIndex(handle), FPDFText_GetSchCount(handle)));
				} while(FPDFText_FindNext(handle) != 0);
				FPDFText_FindClose(handle);
			}
			return hits;
		}
	}
}
