/*
 * Splits a comma-separated list of bracketed tokens into the text inside each bracket pair.
 * ExtractTokens walks the trimmed input char by char and starts a chunk at each start delimiter. A
 * comma ends the chunk only when an end delimiter came before it with nothing but whitespace in
 * between. AddTokenFromChunk then strips the outermost delimiters, so "[a], [b]" gives "a" and
 * "b".
 */
using System;
using System.Collections.Generic;

namespace PELTENOR.DocComposer
{
	public class QWTokenExtractor
	{
		private readonly char _startTokenChar = '[';
		private readonly char _endTokenChar = ']';

		public QWTokenExtractor()
		{
		}

		public QWTokenExtractor(char startTokenChar, char endTokenChar)
		{
			_startTokenChar = startTokenChar;
			_endTokenChar = endTokenChar;
		}

		/// <summary>
		/// Extract token from the given input
		/// </summary>
		public List<string> ExtractTokens(string input)
		{
			List<string> tokens = new List<string>();

			if (string.IsNullOrWhiteSpace(input))
			{
				return tokens;
			}

			List<char> chunk = new List<char>();
			bool collectChars = false;
			string val = input.Trim();
			bool openingTagFound = false;


			foreach (var chr in val)
			{
				if (!collectChars)
				{
					if (chr == _startTokenChar)
					{
						collectChars = true;
						openingTagFound = false;
						chunk.Clear();
						chunk.Add(chr);
					}
				}
				else
				{
					if (chr == _endTokenChar)
					{
						chunk.Add(chr);
						openingTagFound = true;
					}
					else if (chr == ',' && openingTagFound == true)
					{
						AddTokenFromChunk(tokens, chunk);
						collectChars = false;
					}
					else
					{
						// A whitespace char keeps a pending end delimiter valid, and any other
						// char cancels it, so in "[a]b," the comma is kept in the chunk and
						// reading continues.
						openingTagFound = char.IsWhiteSpace(chr) && openingTagFound;
						chunk.Add(chr);
					}

				}
			}

			//If chunk have some char just add them in tokens
			if (collectChars)
			{
				AddTokenFromChunk(tokens, chunk);
			}

			return tokens;
		}

		private void AddTokenFromChunk(List<string> tokens, List<char> chunk)
		{
			if (chunk.Count < 1)
			{
				return;
			}

			var chunkText = new string(chunk.ToArray()).Trim();

			//For sub tables
			int startIndex = chunkText.IndexOf(_startTokenChar);
			int endIndex = chunkText.LastIndexOf(_endTokenChar);

			// Without a delimiter pair, as in an unclosed "[abc" chunk, the trimmed chunk is kept
			// with its "[".
			if (startIndex != -1 && endIndex > startIndex)
			{
				tokens.Add(chunkText.Substring(startIndex + 1, endIndex - startIndex - 1).Trim());
			}
			else
			{
				tokens.Add(chunkText);
			}
		}
	}
}
