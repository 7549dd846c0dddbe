/*
 * Opens two Word files through Office automation, checks whether the first paragraph of each has
 * the same text, font size and boldness, and prints one line per check. It then prints the share
 * of checks that matched as a percentage and closes both documents.
 */
using System;

namespace prototype
{
    class Program
    {
        static void Main( string[] args )
        {
            Console.WriteLine( "Compare file1 and file2:\n" );
            string file1 = @"D:/file1.docx";
            string file2 = @"D:/file2.docx";
            Microsoft.Office.Interop.Word.Application app =
                new Microsoft.Office.Interop.Word.Application();

            Microsoft.Office.Interop.Word.Document aDoc =
                new Microsoft.Office.Interop.Word.Document();
            Microsoft.Office.Interop.Word.Document bDoc =
                new Microsoft.Office.Interop.Word.Document();
            try
            {
                // Documents.Add treats each path as a template, so aDoc and bDoc are new documents
                // built from the files rather than the files themselves.
                bDoc = app.Documents.Add( file2 );
                aDoc = app.Documents.Add( file1 );

                int aTotal = 0, aCorrect = 0;
                bool match;
                // The loop runs once with i = 0; Word collections start at 1, hence i + 1.
                for( var i = 0; i < 1; i++ )
                {
                    {
                        match = aDoc.Paragraphs[ i + 1 ].Range.Text == bDoc.Paragraphs[ i + 1 ].Range.Text;
                        Console.WriteLine( match ? "Texts match" : "Texts don't match" );
                        aTotal += 1;
                        aCorrect = match ? aCorrect + 1 : aCorrect;
                    }

                    {
                        match = aDoc.Paragraphs[ i + 1 ].Range.Font.Size == bDoc.Paragraphs[ i + 1 ].Range.Font.Size;
                        Console.WriteLine( match ? "Font sizes match" : "Font sizes don't match" );
                        aTotal += 1;
                        aCorrect = match ? aCorrect + 1 : aCorrect;
                    }

                    {
                        match = aDoc.Paragraphs[ i + 1 ].Range.Font.Bold == bDoc.Paragraphs[ i + 1 ].Range.Font.Bold;
                        Console.WriteLine( match ? "Font boldnesses match" : "Font boldnesses don't match" );
                        aTotal += 1;
                        aCorrect = match ? aCorrect + 1 : aCorrect;
                    }

                    Console.WriteLine();
                }

                // The cast avoids integer division; after one pass aTotal is 3, so two matches
                // give 2 / 3 * 100 = 66.67.
                double correctness = ( double )aCorrect / aTotal * 100;
                // The "#.00" format drops a leading zero, so 0% prints as ".00%".
                Console.WriteLine( "{0:#.00}% of correctness.", correctness );
                Console.ReadKey();
            }
            finally
            {
                // The finally block closes both documents even if a comparison throws.
                aDoc.Close();
                bDoc.Close();
            }
        }
    }
}
