// Stand-in for the PDF tools jar the program runs (`java -cp <jar> Split <file.pdf>`): writes each page
// of the file to <name>_page<N>.pdf beside it, N from 1, handing the work to PDFBox.
import java.io.File;
import java.util.List;
import org.apache.pdfbox.multipdf.Splitter;
import org.apache.pdfbox.pdmodel.PDDocument;

public class Split {
    public static void main(String[] args) throws Exception {
        File input = new File(args[0]);
        String base = input.getName().replaceFirst("(?i)\\.pdf$", "");
        try (PDDocument document = PDDocument.load(input)) {
            List<PDDocument> pages = new Splitter().split(document);
            for (int i = 0; i < pages.size(); i++) {
                try (PDDocument page = pages.get(i)) {
                    page.save(new File(input.getParentFile(), base + "_page" + (i + 1) + ".pdf"));
                }
            }
        }
    }
}
