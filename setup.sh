#!/usr/bin/env bash
# Installs Mono and Xvfb from Debian's packages where they are missing.
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || [ ! -d /usr/lib/mono/gac/System.Windows.Forms ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends \
    mono-runtime mono-devel libmono-system-windows-forms4.0-cil xvfb xauth >/dev/null
fi
