// Stand-in for the DI-to-PDF converter, written for this project: reads the DI document's element
// text (its DTD is not fetched), lays it out as XSL-FO and has Apache FOP (Debian package `fop`)
// write the PDF, with FOP's font auto-detection finding the installed fonts.
// Run: java Di2Pdf.java <diFile> <pdfFile>
import java.io.File;
import java.io.StringReader;
import java.nio.charset.StandardCharsets;
import java.nio.file.Files;
import java.nio.file.Path;
import java.util.ArrayList;
import java.util.List;
import java.util.stream.Stream;

import javax.xml.parsers.DocumentBuilder;
import javax.xml.parsers.DocumentBuilderFactory;

import org.w3c.dom.Document;
import org.w3c.dom.Element;
import org.w3c.dom.NamedNodeMap;
import org.w3c.dom.Node;
import org.xml.sax.InputSource;

public class Di2Pdf {

    // A TrueType Ming font with Chinese and Latin glyphs (Debian package fonts-arphic-uming); FOP
    // cannot read the CFF outlines of the Noto CJK collections.
    private static final String FONTS = "AR PL UMing TW";

    private static final String FOP_CONFIG =
            "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n"
            + "<fop version=\"1.0\">\n"
            + "  <renderers>\n"
            + "    <renderer mime=\"application/pdf\">\n"
            + "      <fonts><auto-detect/></fonts>\n"
            + "    </renderer>\n"
            + "  </renderers>\n"
            + "</fop>\n";

    public static void main(String[] args) throws Exception {
        if (args.length != 2) {
            System.err.println("usage: java Di2Pdf.java <diFile> <pdfFile>");
            System.exit(2);
        }
        File di = new File(localPath(args[0]));
        File pdf = new File(localPath(args[1]));

        String fo = toFo(parse(di));

        Path work = Files.createTempDirectory("di2pdf");
        try {
            Path foFile = work.resolve("di.fo");
            Path config = work.resolve("fop.xconf");
            Path log = work.resolve("fop.log");
            Files.write(foFile, fo.getBytes(StandardCharsets.UTF_8));
            Files.write(config, FOP_CONFIG.getBytes(StandardCharsets.UTF_8));

            ProcessBuilder pb = new ProcessBuilder("fop", "-q", "-c", config.toString(),
                    "-fo", foFile.toString(), "-pdf", pdf.getAbsolutePath());
            pb.redirectErrorStream(true);
            pb.redirectOutput(log.toFile());
            int rc = pb.start().waitFor();
            if (rc != 0) {
                System.err.println(new String(Files.readAllBytes(log), StandardCharsets.UTF_8));
                System.exit(rc);
            }
        } finally {
            try (Stream<Path> files = Files.walk(work)) {
                files.sorted((a, b) -> b.compareTo(a)).forEach(p -> p.toFile().delete());
            }
        }
    }

    /** The program joins paths with "\"; on this platform they take "/". */
    private static String localPath(String p) {
        return File.separatorChar == '/' ? p.replace('\\', '/') : p;
    }

    /** Loads the DI without fetching its DTD or any external entity. */
    private static Document parse(File di) throws Exception {
        DocumentBuilderFactory f = DocumentBuilderFactory.newInstance();
        f.setValidating(false);
        f.setNamespaceAware(false);
        f.setFeature("http://apache.org/xml/features/nonvalidating/load-external-dtd", false);
        DocumentBuilder b = f.newDocumentBuilder();
        b.setEntityResolver((publicId, systemId) -> new InputSource(new StringReader("")));
        return b.parse(di);
    }

    private static String toFo(Document doc) {
        Element root = doc.getDocumentElement();
        StringBuilder fo = new StringBuilder();
        fo.append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
        fo.append("<fo:root xmlns:fo=\"http://www.w3.org/1999/XSL/Format\">\n");
        fo.append("<fo:layout-master-set><fo:simple-page-master master-name=\"A4\" page-width=\"210mm\" page-height=\"297mm\""
                + " margin-top=\"20mm\" margin-bottom=\"20mm\" margin-left=\"25mm\" margin-right=\"20mm\">"
                + "<fo:region-body/></fo:simple-page-master></fo:layout-master-set>\n");
        fo.append("<fo:page-sequence master-reference=\"A4\"><fo:flow flow-name=\"xsl-region-body\" font-family=\"")
                .append(FONTS).append("\" font-size=\"12pt\" line-height=\"1.6\">\n");
        // The root element names the kind of document (函, 簽, ...): it heads the page.
        fo.append("<fo:block font-size=\"20pt\" font-weight=\"bold\" text-align=\"center\" space-after=\"12pt\">")
                .append(escape(root.getTagName())).append("</fo:block>\n");
        for (Node n = root.getFirstChild(); n != null; n = n.getNextSibling()) {
            if (n instanceof Element) {
                render((Element) n, 0, fo);
            }
        }
        fo.append("</fo:flow></fo:page-sequence></fo:root>\n");
        return fo.toString();
    }

    /**
     * One block per element: its label (段名 of a 段落, 序號 of a 條列, otherwise the element name)
     * followed by its text. The 條列 items of an element follow it, indented one step further.
     */
    private static void render(Element e, int level, StringBuilder fo) {
        String label;
        if (e.getTagName().equals("段落")) {
            label = e.getAttribute("段名");
        } else if (e.getTagName().equals("條列")) {
            label = e.getAttribute("序號");
        } else {
            label = e.getTagName() + "：";
        }

        List<Element> items = new ArrayList<>();
        List<String> parts = new ArrayList<>();
        for (Node n = e.getFirstChild(); n != null; n = n.getNextSibling()) {
            if (n instanceof Element && ((Element) n).getTagName().equals("條列")) {
                items.add((Element) n);
            } else {
                collectText(n, parts);
            }
        }
        if (!e.hasChildNodes()) {
            collectText(e, parts);
        }

        fo.append("<fo:block start-indent=\"").append(2 * level).append("em\" space-after=\"4pt\">")
                .append(escape(label + String.join(" ", parts))).append("</fo:block>\n");
        for (Element item : items) {
            render(item, level + 1, fo);
        }
    }

    /**
     * The text nodes under n, each with its white space collapsed. An empty element (such as
     * <速別 代碼="普通件"/>) holds its value in its attributes: their values are taken instead.
     */
    private static void collectText(Node n, List<String> parts) {
        if (n instanceof Element && !n.hasChildNodes()) {
            NamedNodeMap attrs = n.getAttributes();
            for (int i = 0; i < attrs.getLength(); i++) {
                String v = attrs.item(i).getNodeValue().trim();
                if (!v.isEmpty()) {
                    parts.add(v);
                }
            }
        }
        if (n.getNodeType() == Node.TEXT_NODE || n.getNodeType() == Node.CDATA_SECTION_NODE) {
            String t = n.getNodeValue().replaceAll("\\s+", " ").trim();
            if (!t.isEmpty()) {
                parts.add(t);
            }
        }
        for (Node c = n.getFirstChild(); c != null; c = c.getNextSibling()) {
            collectText(c, parts);
        }
    }

    private static String escape(String s) {
        return s.replace("&", "&amp;").replace("<", "&lt;").replace(">", "&gt;");
    }
}
