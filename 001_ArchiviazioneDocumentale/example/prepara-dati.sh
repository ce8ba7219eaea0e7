#!/usr/bin/env bash
# Lays out the data as the system's installation would: the TO folder given ($1) with dbfs\ (arc_doc,
# error) and tmp\, and the operator's folder that ToUtils.getTmpDirForTO() computes under Mono
# ($HOME/<user>/sfera), with usr_prefs. Existing tables are kept.
set -euo pipefail
top=$(cd "$(dirname "$0")/../.." && pwd)
to=$1
sfera="$HOME/$(id -un | tr '[:upper:]' '[:lower:]')/sfera"
mkdir -p "$to/dbfs" "$to/tmp" "$sfera"
cat "$top/001_ArchiviazioneDocumentale/src/schema.sql" "$top/002_SQLVFP/src/schema.sql" | sqlite3 "$to/dbfs/vfp.db"
sqlite3 "$sfera/vfp.db" < "$top/001_ArchiviazioneDocumentale/src/schema.sql"
