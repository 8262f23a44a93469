#!/usr/bin/env bash
# Builds the PDF tools stand-in into bin/pdftools.jar, on Debian's PDFBox 2.
set -euo pipefail
cd "$(dirname "$0")"
libs=/usr/share/java/pdfbox2.jar:/usr/share/java/fontbox2.jar:/usr/share/java/commons-logging.jar
mkdir -p bin/classes
javac -nowarn -cp "$libs" -d bin/classes Split.java Concat.java
printf 'Class-Path: %s\n' "${libs//:/ }" > bin/manifest.txt
jar cfm bin/pdftools.jar bin/manifest.txt -C bin/classes .
